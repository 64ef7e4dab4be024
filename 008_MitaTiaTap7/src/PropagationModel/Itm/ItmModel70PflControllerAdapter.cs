/*
 * Declares field-only data holders in the Itm namespace: PflArray pairs an elevation list with a
 * step count and a step length, and the three remaining classes carry numeric state with
 * two-element arrays preallocated.
 */
namespace MitaTia.Tap7.PropagationModel.Itm
{
    internal class PflArray
    {
        public System.Collections.Generic.IList<double> Elev;
        public int NSteps;
        public double Stepm;

        /// <summary>
        /// Keeps a reference to the given list, and nothing ties NSteps to Elev.Count.
        /// </summary>
        public PflArray(System.Collections.Generic.IList<double> elev, int nSteps, double stepm)
        {
            Elev = elev;
            NSteps = nSteps;
            Stepm = stepm;
        }
    }

    internal class prop_type
    {
        public double[] hg = new double[2];
        public double aref;
        public double dist;
        /// <summary>
        /// A new Complex is zero; zgndreal and zgndimag are separate fields that this class never
        /// keeps in step with zgnd.
        /// </summary>
        public System.Numerics.Complex zgnd = new System.Numerics.Complex();
        public double wn;
        public double dh;
        public double ens;
        public double gme;
        public double[] he = new double[2];
        public double[] dl = new double[2];
        public double[] the = new double[2];
        public double zgndreal;
        public double zgndimag;
        public int kwx;
        public int mdp;

        public prop_type() {}
    }

    internal class propv_type
    {
        public double sgc;
        public int lvar;
        public int mdvar;
        public int klim;
        public propv_type() {}
    }

    internal class propa_type
    {
        public double[] dls = new double[2];
        public double dlsa;
        public double dx;
        public double ael;
        public double ak1;
        public double ak2;
        public double aed;
        public double emd;
        public double aes;
        public double ems;
        public double dla;
        public double tha;
        public propa_type() {}
    }
}
