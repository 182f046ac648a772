namespace PTPresentation.Util
{
    /// <summary>
    /// The program's string table (Models.MainReferences.Strings) and the texts the order commands
    /// show.
    /// </summary>
    public class Strings
    {
        private static readonly Strings instance = new Strings();

        private Strings()
        {
        }

        public static Strings Instance
        {
            get { return instance; }
        }

        public IStrings PTStrings
        {
            get { return MainReferences.Strings; }
        }

        public string buy
        {
            get { return PTStrings.GetValue("button.buy"); }
        }

        public string sell
        {
            get { return PTStrings.GetValue("button.sell"); }
        }

        public string bid
        {
            get { return PTStrings.GetValue("lbl.bid"); }
        }

        public string offer
        {
            get { return PTStrings.GetValue("lbl.offer"); }
        }

        public string strategy_type
        {
            get { return PTStrings.GetValue("lbl.strategy.type"); }
        }

        public string close
        {
            get { return PTStrings.GetValue("button.close"); }
        }

        public string cancel
        {
            get { return PTStrings.GetValue("button.cancel"); }
        }

        public string manage_risk
        {
            get { return PTStrings.GetValue("menu.manage.risk"); }
        }

        public string view_in_blotter
        {
            get { return PTStrings.GetValue("menu.view.in.blotter"); }
        }

        public string view_details
        {
            get { return PTStrings.GetValue("menu.view.details"); }
        }
    }
}
