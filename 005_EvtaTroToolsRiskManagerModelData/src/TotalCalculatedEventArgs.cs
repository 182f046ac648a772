/*
 * Event data carrying a total position, its PositionType and a pricing flag, all set once in the
 * constructor and exposed read-only.
 */
using System;

namespace EvtaTro.Tools.RiskManager.Model.Data.Positions
{
	public class TotalCalculatedEventArgs : EventArgs
	{
		private Tools.Common.Data.Position m_Position;
		private PositionType m_PositionType;
		private bool m_IsForPricing;
		public TotalCalculatedEventArgs(Tools.Common.Data.Position total, PositionType positionType, bool isForPricing)
		{
			// Holds the result of total.Clone() rather than total itself; a null total throws
			// NullReferenceException here.
			m_Position = total.Clone();
			m_PositionType = positionType;
			m_IsForPricing = isForPricing;
		}
		/// <summary>
		/// Leaves IsForPricing false.
		/// </summary>
		public TotalCalculatedEventArgs(Tools.Common.Data.Position total, PositionType positionType)
			: this(total, positionType, false) { }
		public bool IsForPricing
		{
			get { return m_IsForPricing; }
		}
		public Tools.Common.Data.Position Position
		{
			get { return m_Position; }
		}
		public PositionType PositionType
		{
			get { return m_PositionType; }
		}
	}
}
