using System;
using System.Collections.Generic;

namespace Models
{
    /// <summary>
    /// Kind of a tradable instrument.
    /// </summary>
    public enum InstrumentType
    {
        FX,
        CFD,
        FXOption,
        CFDOption
    }

    /// <summary>
    /// Double dispatch over the concrete instrument classes; the quote and request factories build
    /// through it.
    /// </summary>
    public interface InstrumentVisitor<T>
    {
        T visit(FX visitee);

        T visit(CFD visitee);

        T visit<U>(Option<U> visitee)
            where U : Underlying;
    }

    /// <summary>
    /// A tradable instrument, identified by its symbol.
    /// </summary>
    public abstract class Instrument
    {
        /// <summary>
        /// The loaded cash and option instruments; lock SyncRoot while reading or changing them.
        /// </summary>
        public static readonly List<Instrument> CashInstrumentList = new List<Instrument>();

        public static readonly List<Instrument> OptionInstrumentList = new List<Instrument>();

        public static readonly object SyncRoot = new object();

        protected Instrument(string id, string description)
        {
            this.ID = id;
            this.Description = description;
        }

        public string ID
        {
            get;
            private set;
        }

        public string Description
        {
            get;
            set;
        }

        public bool IsAvailable
        {
            get;
            set;
        }

        public abstract InstrumentType InstrumentType
        {
            get;
        }

        public abstract T accept<T>(InstrumentVisitor<T> visitor);
    }

    /// <summary>
    /// An instrument that options can be written on.
    /// </summary>
    public abstract class Underlying : Instrument
    {
        protected Underlying(string name, string ric, string description, uint decimalPlaces, double pipSize)
            : base(name, description)
        {
            this.Ric = ric;
            this.DecimalPlaces = decimalPlaces;
            this.PipSize = pipSize;
        }

        public string Ric
        {
            get;
            private set;
        }

        public uint DecimalPlaces
        {
            get;
            private set;
        }

        public double PipSize
        {
            get;
            private set;
        }
    }

    public class FX : Underlying
    {
        public FX(string name, string ric, string description, uint decimalPlaces, double pipSize)
            : base(name, ric, description, decimalPlaces, pipSize)
        {
        }

        public override InstrumentType InstrumentType
        {
            get { return InstrumentType.FX; }
        }

        public override T accept<T>(InstrumentVisitor<T> visitor)
        {
            return visitor.visit(this);
        }
    }

    public class CFD : Underlying
    {
        public CFD(string name, string ric, string description, uint decimalPlaces, double pipSize)
            : base(name, ric, description, decimalPlaces, pipSize)
        {
        }

        public override InstrumentType InstrumentType
        {
            get { return InstrumentType.CFD; }
        }

        public override T accept<T>(InstrumentVisitor<T> visitor)
        {
            return visitor.visit(this);
        }
    }

    /// <summary>
    /// An option expiry: its tenor (as the price settings name it) and its expiry date.
    /// </summary>
    public interface IOption
    {
        string TenorValue { get; }

        DateTime ExpiryDate { get; }
    }

    /// <summary>
    /// Option on an underlying at one tenor; it is quoted under the underlying's symbol and
    /// described by the expiry's title.
    /// </summary>
    public class Option<U> : Instrument, IOption
        where U : Underlying
    {
        private readonly U underlying;

        public Option(U underlying, string tenor, string description, DateTime expiryDate)
            : base(underlying.ID, description)
        {
            this.underlying = underlying;
            this.TenorValue = tenor;
            this.ExpiryDate = expiryDate;
        }

        public string TenorValue { get; private set; }

        public DateTime ExpiryDate { get; private set; }

        public override InstrumentType InstrumentType
        {
            get { return underlying.InstrumentType == InstrumentType.CFD ? InstrumentType.CFDOption : InstrumentType.FXOption; }
        }

        public override T accept<T>(InstrumentVisitor<T> visitor)
        {
            return visitor.visit(this);
        }
    }

    /// <summary>
    /// Builds the option of one expiry (tenor, title and date) on an underlying.
    /// </summary>
    public class OptionBuilder
    {
        private readonly string tenor;

        private readonly string description;

        private readonly DateTime expiryDate;

        private OptionBuilder(string tenor, string description, DateTime expiryDate)
        {
            this.tenor = tenor;
            this.description = description;
            this.expiryDate = expiryDate;
        }

        public static OptionBuilder ToBuilder(string tenor, string description, DateTime expiryDate)
        {
            return new OptionBuilder(tenor, description, expiryDate);
        }

        public Option<U> Build<U>(U underlying)
            where U : Underlying
        {
            return new Option<U>(underlying, this.tenor, this.description, this.expiryDate);
        }
    }
}
