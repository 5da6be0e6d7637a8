/*
 * A thin COM-facing wrapper that drives a single ECWModel.ECWModel instance through a flat set of
 * methods. Callers push inputs through the set methods, which copy each value straight onto the
 * model. They then call CalcEnth to run the model's calculation and read results through the get
 * methods. Most getters return model members unchanged, while a few derive a value: a pressure
 * difference, or a fraction scaled to a percentage. Every call on one helper object shares that
 * one model, so its state carries over between runs.
 */
using System;
using System.Runtime.InteropServices;
using ECWModel;


namespace ECWModelHelper
{
    /// <summary>
    /// The fixed Guid gives this interface a stable identity for COM interop, so it must stay
    /// unchanged while clients depend on it.
    /// </summary>
    [Guid("E6959E2F-0D23-49DE-B66E-8B17B4730B08")]
    public interface IManagedInterface
    {
        void setToa(double Toa);
        void setHUMunits(string HUMunits);
        void setHUMoa(double HUMoa);
        void setTra(double Tra);
        void setHUMra(double HUMra);
        void setVprocess(double Vprocess);
        void setVreturn(double Vreturn);
        void setalt(double alt);
        void setPoa(double Poa);
        void setPra(double Pra);
        void setPurge(bool Purge);
        void setPurgeAngle(double PurgeAngle);
        void setWhlDiam(double WhlDiam);
        void setHbDiam(double HbDiam);
        void setWhlDepth(double WhlDepth);
        void setFlute(string Flute);
        void setSupplyStd(bool  SupplyStd);
        void setOutdoorStd(bool OutdoorStd);
        void setOutdoorAct(bool OutdoorAct);
        void setSupplyAct(bool SupplyAct);
        void setWhlArea(double WhlArea);
        void setWhlSpeed(double WhlSpeed);
        void setSEWSelect(bool SEWSelect);
        void CalcEnth();
        double getTsa();
        double getHUMsa();
        double getTea();
        double getHUMea();
        double getPurgeAngle();
        double getVpurge();
        double getVoa();
        double getVoaa();
        double getVsa();
        double getVsaa();
        double getVra();
        double getVraa();
        double getVea();
        double getVeaa();
        double getdPsa();
        double getdPra();
        double getDiffpres();
        string getEATR();
        string getOACF();
        double getVelocityOA();
        double getVelocityEA();
        double getEffSens();
        double getEffLate();
        double getEffTotal();
        double getRecTotal();
        string getCertified();
        object getVersion();
    }

    /// <summary>
    /// Each helper owns its own model, so separate helper objects never share inputs or results.
    /// </summary>
    [Guid("AFE9470E-212A-4FAF-AC55-FF838D686E7B")]
    public class CECWModelHelper : IManagedInterface
    {
        /// <summary>
        /// The one model all setters write to and all getters read from; it is created once and
        /// never replaced.
        /// </summary>
        private ECWModel.ECWModel ECW;

        public CECWModelHelper()
        {
            ECW = new ECWModel.ECWModel();
        }

        /// <summary>
        /// None of the setters validates or converts its argument, so ranges and units are whatever
        /// the model itself accepts.
        /// </summary>
        public void setToa(double Toa)
            {ECW.Toa = Toa;}

        public void setHUMunits(string HUMunits)
            {ECW.HUMunits = HUMunits;}

        public void setHUMoa(double HUMoa)
            {ECW.HUMoa = HUMoa;}

        public void setTra(double Tra)
            {ECW.Tra = Tra;}

        public void setHUMra(double HUMra)
            {ECW.HUMra = HUMra;}

        public void setVprocess(double Vprocess)
            {ECW.Vprocess = Vprocess;}

        public void setVreturn(double Vreturn)
            {ECW.Vreturn = Vreturn;}

        public void setalt(double alt)
            {ECW.alt = alt;}

        public void setPoa(double Poa)
            {ECW.Poa = Poa;}

        public void setPra(double Pra)
            {ECW.Pra = Pra;}

        public void setPurge(bool Purge)
            {ECW.Purge = Purge;}

        public void setPurgeAngle(double PurgeAngle)
            {ECW.PurgeAngle = PurgeAngle;}

        public void setWhlDiam(double WhlDiam)
            {ECW.WhlDiam = WhlDiam;}

        public void setHbDiam(double HbDiam)
            {ECW.HbDiam = HbDiam;}

        public void setWhlDepth(double WhlDepth)
            {ECW.WhlDepth = WhlDepth;}

        public void setFlute(string Flute)
            {ECW.Flute = Flute;}

        public void setSupplyStd(bool SupplyStd)
            {ECW.SupplyStd = SupplyStd;}

        public void setOutdoorStd(bool OutdoorStd)
            {ECW.OutdoorStd = OutdoorStd;}

        public void setOutdoorAct(bool OutdoorAct)
            {ECW.OutdoorAct = OutdoorAct;}

        public void setSupplyAct(bool SupplyAct)
            {ECW.SupplyAct = SupplyAct;}

        public void setWhlArea(double WhlArea)
            {ECW.WhlArea = WhlArea;}

        public void setWhlSpeed(double WhlSpeed)
            {ECW.WhlSpeed = WhlSpeed;}

        public void setSEWSelect(bool SEWSelect)
            {ECW.SEWSelect = SEWSelect;}

        /// <summary>
        /// Runs the model's calculation on whatever inputs are currently set; inputs not set since
        /// construction keep the model's own values.
        /// </summary>
        public void CalcEnth()
            {ECW.CalcEnth();}

        /// <summary>
        /// The getters read model members directly, so they report whatever state the model holds
        /// at the time of the call, normally after CalcEnth.
        /// </summary>
        public double getTsa()
            {return ECW.Tsa;}

        public double getHUMsa()
            {return ECW.HUMsa;}

        public double getTea()
            {return ECW.Tea;}

        public double getHUMea()
            {return ECW.HUMea;}

        /// <summary>
        /// Reads back the same member that setPurgeAngle writes, so it returns the set value unless
        /// the model changes it during CalcEnth.
        /// </summary>
        public double getPurgeAngle()
            {return ECW.PurgeAngle;}

        public double getVpurge()
            {return ECW.Vpurge;}

        public double getVoa()
            {return ECW.Voa;}

        public double getVoaa()
            {return ECW.Voaa;}

        public double getVsa()
            {return ECW.Vsa;}

        public double getVsaa()
            {return ECW.Vsaa;}

        public double getVra()
            {return ECW.Vra;}

        public double getVraa()
            {return ECW.Vraa;}

        public double getVea()
            {return ECW.Vea;}

        public double getVeaa()
            {return ECW.Veaa;}

        public double getdPsa()
            {return ECW.dPsa;}

        public double getdPra()
            {return ECW.dPra;}

        /// <summary>
        /// Derived rather than stored: the supply-side pressure drop is subtracted from the purge
        /// pressure value, e.g. dpPurge 1.2 and dPsa 0.8 give 0.4.
        /// </summary>
        public double getDiffpres()
            {return ECW.dpPurge - ECW.dPsa;}

        public string getEATR()
            {return ECW.EATR;}

        public string getOACF()
            {return ECW.OACF;}

        public double getVelocityOA()
            {return ECW.VelocityOA;}

        public double getVelocityEA()
            {return ECW.VelocityEA;}

        /// <summary>
        /// The model holds this value as a fraction, and it is multiplied by 100 for the caller,
        /// e.g. EunbalS 0.75 returns 75.0.
        /// </summary>
        public double getEffSens()
            {return ECW.EunbalS * 100.0;}

        public double getEffLate()
            {return ECW.EunbalL * 100.0;}

        /// <summary>
        /// Same scaling as the sensible and latent values: EunbalT 0.6 returns 60.0.
        /// </summary>
        public double getEffTotal()
            {return ECW.EunbalT * 100.0;}

        /// <summary>
        /// Unlike the efficiency getters, HTTotal is returned without scaling.
        /// </summary>
        public double getRecTotal()
            {return ECW.HTTotal;}

        public string getCertified()
            {return ECW.Certified;}

        /// <summary>
        /// Returned as object, so the caller gets whatever type the model uses for Version.
        /// </summary>
        public object getVersion()
            {return ECW.Version;}
    }
}
