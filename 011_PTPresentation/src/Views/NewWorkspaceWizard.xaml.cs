using System.Collections.ObjectModel;
using System.Windows.Controls;
using System.Windows.Media;

namespace PTPresentation.Views
{
    /// <summary>
    /// Lists workspace templates, each with its icon, name and description, for the user to pick.
    /// </summary>
    public partial class NewWorkspaceWizard : UserControl
    {
        private readonly ObservableCollection<WorkspaceTemplateItem> templates = new ObservableCollection<WorkspaceTemplateItem>();

        public NewWorkspaceWizard()
        {
            this.InitializeComponent();
            this.TemplateList.ItemsSource = this.templates;
        }

        public WorkspaceTemplateItem SelectedTemplate
        {
            get { return this.TemplateList.SelectedItem as WorkspaceTemplateItem; }
        }

        /// <summary>
        /// Adds a template; the list takes the font given (points at 96 dots per inch).
        /// </summary>
        public void Add(string name, string description, string imageFileName, System.Drawing.Font font, object template)
        {
            this.FontFamily = new FontFamily(font.FontFamily.Name);
            this.FontSize = font.SizeInPoints * 96.0 / 72.0;
            this.templates.Add(new WorkspaceTemplateItem(name, description, imageFileName, template));
        }
    }

    /// <summary>
    /// One template of the wizard; template is the program's own template object.
    /// </summary>
    public class WorkspaceTemplateItem
    {
        public WorkspaceTemplateItem(string name, string description, string imageFileName, object template)
        {
            this.Name = name;
            this.Description = description;
            this.ImageFileName = imageFileName;
            this.template = template;
        }

        public string Name { get; private set; }

        public string Description { get; private set; }

        public string ImageFileName { get; private set; }

        public object template { get; private set; }
    }
}
