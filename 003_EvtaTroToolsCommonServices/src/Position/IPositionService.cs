using System.Drawing;

namespace EvtaTro.Tools.Common.Services.Position
{
    public interface IPositionService
    {
        Size GetControlSize(string controlKey);
        void SaveControlSize(string controlKey, Size size);
    }
}
