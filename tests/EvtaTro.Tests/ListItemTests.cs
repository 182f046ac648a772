using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using Models;
using Xunit;

namespace EvtaTro.Tests
{
    public class ListItemTests
    {
        /// <summary>A combo that, like a list control, selects only inside its bound list.</summary>
        private class Combo : IComboBox
        {
            private int selectedIndex = -1;

            public event EventHandler SelectedIndexChanged;

            public object DataSource { get; set; }

            public string DisplayMember { get; set; }

            public string ValueMember { get; set; }

            public ComboBoxStyle DropDownStyle { get; set; }

            public IList Items
            {
                get { return (IList)DataSource; }
            }

            public object SelectedItem
            {
                get { return selectedIndex < 0 ? null : Items[selectedIndex]; }
            }

            public int SelectedIndex
            {
                get { return selectedIndex; }
                set
                {
                    if (value < -1 || value >= Items.Count) throw new ArgumentOutOfRangeException("value");
                    selectedIndex = value;
                    SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
                }
            }
        }

        private static List<PTListItem<long>> Lots()
        {
            return new List<PTListItem<long>> { new PTListItem<long>(1, "1 lot"), new PTListItem<long>(10, "10 lots"), new PTListItem<long>(100, "100 lots") };
        }

        [Fact]
        public void SetControlBindsTheItemsAndSelectsTheGivenOne()
        {
            var combo = new Combo();
            var lots = Lots();

            PTListItem<long>.SetControl(combo, lots, 1);

            Assert.Same(lots, combo.DataSource);
            Assert.Equal("display", combo.DisplayMember);
            Assert.Equal("valueObject", combo.ValueMember);
            Assert.Equal(10L, ((PTListItem<long>)combo.SelectedItem).valueObject);
            Assert.Equal("10 lots", combo.SelectedItem.ToString());
        }
    }
}
