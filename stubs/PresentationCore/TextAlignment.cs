// Stand-in for WPF's PresentationCore under Mono (run time only): the one type that
// Models.PTListItem holds in a field, so the list items load where WPF is absent.
namespace System.Windows
{
    public enum TextAlignment
    {
    }
}
