using System;
using System.Globalization;

namespace EvtaTro.Tools.Common.Services.Language
{
    /// <summary>
    /// The host program's texts and culture; CultureChanged fires after ChangeCulture switched the
    /// language.
    /// </summary>
    public interface ILanguageService
    {
        event EventHandler CultureChanged;

        CultureInfo CurrentCulture { get; }

        string GetString(string key);

        void ApplyCulture();

        void ChangeCulture(string cultureName);
    }
}
