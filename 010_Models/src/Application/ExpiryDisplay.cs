using System;

namespace Models.Application
{
    /// <summary>
    /// One option expiry as the expiry lists show it.
    /// </summary>
    public class ExpiryDisplay
    {
        public string tenor { get; set; }

        public DateTime expiryDate { get; set; }

        public string shortTitle { get; set; }

        public string selectedDisplay { get; set; }

        public string unselectedDisplay { get; set; }

        public string detailString { get; set; }
    }
}
