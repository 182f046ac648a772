using System;
using System.Configuration;
using System.Globalization;

namespace EvtaTro.Tools.Common.Utils
{
    public static class ConfigurationHelper
    {
        /// <summary>
        /// The appSettings value of the host program's configuration, converted to T; a key that
        /// is not set gives default(T).
        /// </summary>
        public static T GetValue<T>(string key)
        {
            string value = ConfigurationManager.AppSettings[key];
            if (string.IsNullOrEmpty(value))
                return default(T);

            return (T) Convert.ChangeType(value, typeof(T), CultureInfo.InvariantCulture);
        }
    }
}
