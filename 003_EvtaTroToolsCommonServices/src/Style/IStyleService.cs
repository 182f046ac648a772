using System;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.Services.Style
{
    public interface IStyleService
    {
        T CreateStyle<T>() where T : IStyle, new();
        object CreateStyle(Type styleType);
        void SaveStyle(IStyle style);
        void SetXMLOverride(string xml);
    }
}
