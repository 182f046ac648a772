namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Context menu colours and font of the main form, for the WPF views.
    /// </summary>
    public class MainFormStyle : ColorFontStyle<MainFormColorProperties, MainFormFontProperties>
    {
        private static readonly MainFormStyle instance = new MainFormStyle();

        private MainFormStyle()
        {
        }

        public static MainFormStyle Instance
        {
            get { return instance; }
        }
    }
}
