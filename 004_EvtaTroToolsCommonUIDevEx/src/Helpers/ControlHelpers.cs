/*
 * Two extension helpers: one looks up a member by name on a type and then on its base types, the
 * other supplies a reset WindowStyle when none is given.
 */
using System;
using System.Linq;
using System.Reflection;
using DevExpress.XtraCharts.Native;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers {
	public static class ControlHelpers {

		/// <summary>
		/// At each level it asks for public and non-public, instance and static members with the
		/// name and tries only the first one as T; if that fails it moves to BaseType, and it
		/// returns null once the chain ends.
		/// </summary>
		public static T GetMemberInfo<T>(this Type sourceType, string memberName) where T : MemberInfo {
			var t = default(T);
			var found = false;

			do {
				var members = sourceType.GetMember(memberName, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance | BindingFlags.Static);
				t = members?.FirstOrDefault() as T;
				if (t != null) {
					found = true;
				} else {
					sourceType = sourceType.BaseType;
				}
			}
			while (!found && sourceType != null);
			return t;
		}

		public static IWindowStyle GetWindowStyle(this IWindowStyle baseWindowStyle) {
			if (null == baseWindowStyle) {
				WindowStyle windowStyle = new WindowStyle();
				windowStyle.Reset();
				return windowStyle;
			} else {
				return baseWindowStyle;
			}
		}

	}
}
