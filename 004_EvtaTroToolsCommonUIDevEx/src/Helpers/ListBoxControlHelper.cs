using System;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using System.Diagnostics.CodeAnalysis;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    /// <summary>
    /// This class is completley for dealing with issue MCS-4143.
    ///	The UD-3 can only deal with controls that do not have the mouse wheel listening control.
    ///	
    ///	Since DevExpress's BaseListBoxControl only exposes ListBoxScrollInfo, with mouse wheel, scroll bars
    ///	 built-in, we cannot reference the horizontal and vertical scroll bar to prevent stopping the anchors from working.
    ///	
    /// This class simply takes the the list box control and does a simple replace from the current scrollinfo.
    ///	It than uses reflection to pull out all the methods a class would have redifinded (in this case, HScroll and VScroll).
    ///	And if that returns successfully it would use reflection to grab array of events off the control.
    ///	 It resets them to the original setting.
    ///	
    ///	The DevExpress implementation also uses two sets of private methods, in which if you use reflection on the class
    ///	you would find these two objects returning "null." They are not null and are still properly
    ///	working within DevExpress. The Control browser we use, does not take this into account.
    /// </summary>
    [ExcludeFromCodeCoverage]
    [SuppressMessage("Microsoft.Maintainability", "CA1501:AvoidExcessiveInheritance", Justification = "Class is constainted from usage and that objects internal resources.")]
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Class is constainted from usage and that objects internal resources.")]
    [SuppressMessage("StyleCop.CSharp.NamingRules", "SA1312:VariableNamesMustBeCamelCase", Justification = "Constants are okay.")]
    internal class ListBoxControlHelper
    {
        /// <summary>
        /// Overload event for extracting a private method horizontal scrolling from devexpress.
        /// </summary>
        private readonly EventHandler m_onHScrollHandler;

        /// <summary>
        /// Overload event for extracting a private method vertical scrolling from devexpress.
        /// </summary>
        private readonly EventHandler m_onVScrollHandler;

        /// <summary>
        /// Private scroll info value from DevEx classes.
        /// </summary>
        private readonly FieldInfo m_scrollInfo;

        /// <summary>
        /// The DevEx list box whose scroll info is replaced.
        /// </summary>
        private readonly BaseListBoxControl m_listBox;

        /// <summary>
        /// Gets out part of the scroll info class crucial to the anchor implementation.
        /// </summary>
        internal PTListBoxScrollInfo ScrollInfo { get; private set; }

        /// <summary>
        /// Gets the original horizontal using good practices.
        /// </summary>
        internal PTHScrollBar HScroll
        {
            get
            {
                // The as-cast yields null whenever the scroll info holds a plain DevExpress scroll
                // bar rather than the custom one, so callers must handle null.
                return this.ScrollInfo.HScroll as PTHScrollBar;
            }
        }

        /// <summary>
        /// Gets the original vertical using good practicies.
        /// </summary>
        internal PTVScrollBar VScroll
        {
            get
            {
                return this.ScrollInfo.VScroll as PTVScrollBar;
            }
        }

        /// <summary>
        /// Creates the helper for checking the base control and listening for the required events.
        /// </summary>
        /// <param name="baseListBoxControl">Main DevEx-based list box.</param>
        [SuppressMessage(
            "Microsoft.Maintainability",
            "CA1502:AvoidExcessiveComplexity",
            Justification = "Constructor with addition usage of reflection.")]
        public ListBoxControlHelper(BaseListBoxControl baseListBoxControl)
        {
            // The list box must be stored before any reflection lookup, since GetMemberInfo reads
            // its runtime type.
            this.m_listBox = baseListBoxControl;
            // Each scroll handler is bound only if the private method is found; a missing method
            // leaves the handler null and the matching ValueChanged subscription is skipped.
            var hScrollMInfo = this.GetMemberInfo<MethodInfo>("OnHScroll");
            if (hScrollMInfo != null)
            {
                // The delegate is bound to this list box instance, so the scroll bar events call
                // straight into the control's own private handler.
                this.m_onHScrollHandler = Delegate.CreateDelegate(typeof(EventHandler), baseListBoxControl, hScrollMInfo) as EventHandler;
            }

            var vScrollMInfo = this.GetMemberInfo<MethodInfo>("OnVScroll");
            if (vScrollMInfo != null)
            {
                this.m_onVScrollHandler = Delegate.CreateDelegate(typeof(EventHandler), baseListBoxControl, vScrollMInfo) as EventHandler;
            }

            // When the field is not found, m_scrollInfo stays null; both the dispose and reset
            // steps then do nothing and ScrollInfo stays null.
            this.m_scrollInfo = this.GetMemberInfo<FieldInfo>("scrollInfo");
            // The old scroll info must be detached and disposed before the replacement is
            // installed, otherwise both sets of scroll bars would stay on the control and the old
            // ones would keep raising scroll events.
            this.DisposeScrollInfo();
            this.ResetScrollInfo();
        }

        /// <summary>
        /// Disposes of the private scroll info DevEx class.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity", Justification = "Method can be simplified, but this is clear.")]
        private void DisposeScrollInfo()
        {
            ListBoxScrollInfo innerField;
            // Only a value that is a ListBoxScrollInfo is torn down; a null field or another type
            // is left as it is.
            if ((innerField = this.m_scrollInfo?.GetValue(this.m_listBox) as ListBoxScrollInfo) != null)
            {
                // Handlers are removed before the controls are detached and disposed, so the
                // disposed scroll bars hold no delegates bound to the live list box.
                this.UnsubscribeFromValueChanged(innerField);
                innerField.RemoveControls(this.m_listBox);
                innerField.Dispose();
            }
        }

        /// <summary>
        /// Resets the existing scroll info and set it to our version, we also applied our override methods as well
        /// for overriding the horizontal and vertical scrollbar.
        /// </summary>
        private void ResetScrollInfo()
        {
            if (this.m_scrollInfo != null)
            {
                // The replacement is built, attached and subscribed before it is written into the
                // private field, so the control never reads a half-set-up scroll info.
                this.ScrollInfo = new PTListBoxScrollInfo(this.m_listBox);
                this.ScrollInfo.AddControls(this.m_listBox);
                this.SubscribeToValueChanged(this.ScrollInfo);
                this.m_scrollInfo.SetValue(this.m_listBox, this.ScrollInfo);
            }
        }

        /// <summary>
        /// Subscribes our overriden versions the the HScroll's and VScroll's ValueChanged event.
        /// </summary>
        /// <param name="innerField">Our custom class for directing to our version of the HScroll and VScroll.</param>
        private void SubscribeToValueChanged(ListBoxScrollInfo innerField)
        {
            if (this.m_onHScrollHandler != null)
            {
                // Subscribing twice would call the handler twice per change; the constructor
                // subscribes each new scroll info only once.
                innerField.HScroll.ValueChanged += this.m_onHScrollHandler;
            }

            if (this.m_onVScrollHandler != null)
            {
                innerField.VScroll.ValueChanged += this.m_onVScrollHandler;
            }
        }

        /// <summary>
        /// Removes the override objects from the event source for handling the HScroll and VScroll ValueChanged event.
        /// </summary>
        /// <param name="innerField">Our custom class for directing to our version of the HScroll and VScroll.</param>
        private void UnsubscribeFromValueChanged(ListBoxScrollInfo innerField)
        {
            if (this.m_onHScrollHandler != null)
            {
                innerField.HScroll.ValueChanged -= this.m_onHScrollHandler;
            }

            if (this.m_onVScrollHandler != null)
            {
                innerField.VScroll.ValueChanged -= this.m_onVScrollHandler;
            }
        }

        /// <summary>
        /// Gets either a MethodInfo or FieldInfo based off the parameter from the TList Box's private members.
        /// </summary>
        /// <typeparam name="T">Either MethodInfo or FieldInfo for getting at the Type members.</typeparam>
        /// <param name="memberName">Name of the method or field you wish to extract.</param>
        /// <returns>Returns either a MethodInfo or FieldInfo.</returns>
        private T GetMemberInfo<T>(string memberName)
            where T : MemberInfo
        {
            return ControlHelpers.GetMemberInfo<T>(this.m_listBox.GetType(), memberName);
        }
    }
}
