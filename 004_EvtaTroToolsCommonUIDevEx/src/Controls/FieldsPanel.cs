using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.Services.Language;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    /// <summary>
    /// The inputs of a tool: editors left to right in rows, each under its caption; captions and
    /// button texts are language keys, shown by UpdateCaptions.
    /// </summary>
    public class FieldsPanel : PanelControl
    {
        private const int RowHeight = 44;
        private readonly List<KeyValuePair<Control, string>> m_Captions = new List<KeyValuePair<Control, string>>();
        private int m_X = 6;
        private int m_Y = 4;

        public FieldsPanel()
        {
            Dock = DockStyle.Top;
            BorderStyle = BorderStyles.NoBorder;
            Height = RowHeight + 4;
        }

        public T Add<T>(string captionKey, T editor, int width) where T : Control
        {
            var label = new LabelControl { Location = new Point(m_X, m_Y) };
            Controls.Add(label);
            m_Captions.Add(new KeyValuePair<Control, string>(label, captionKey));
            editor.Bounds = new Rectangle(m_X, m_Y + 17, width, 21);
            Controls.Add(editor);
            m_X += width + 10;
            return editor;
        }

        public SpinEdit AddSpin(string captionKey, int decimals, int width)
        {
            var spin = Add(captionKey, new SpinEdit(), width);
            spin.Properties.Increment = (decimal)Math.Pow(10, -decimals);
            spin.Properties.DisplayFormat.FormatString = "n" + decimals;
            spin.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric;
            return spin;
        }

        public SimpleButton AddButton(string textKey, EventHandler click)
        {
            var button = new SimpleButton { Bounds = new Rectangle(m_X, m_Y + 16, 90, 23) };
            button.Click += click;
            Controls.Add(button);
            m_Captions.Add(new KeyValuePair<Control, string>(button, textKey));
            m_X += 100;
            return button;
        }

        public void NewRow()
        {
            m_X = 6;
            m_Y += RowHeight;
            Height = m_Y + RowHeight + 4;
        }

        public void UpdateCaptions(ILanguageService languageService)
        {
            foreach (var caption in m_Captions)
                caption.Key.Text = languageService.GetString(caption.Value);
        }
    }
}
