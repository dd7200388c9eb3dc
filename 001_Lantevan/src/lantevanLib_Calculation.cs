/*
 * Volume and taper arithmetic on integer measurements, plus one random generator shared by all
 * callers. tpf_tyviProfiiliFunktio_V001 converts its coefficient strings through
 * lantevanLib_HqcHandling.GetDouble before using them, and GetRandom_V001 serialises every draw on
 * rndInitLock.
 */
using System;
using System.Collections.Generic;
using static System.Math;

namespace Lantevan
{
    internal class lantevanLib_Calculation
    {
        private System.Random rnd;

        private readonly object rndInitLock = new object();

        protected internal double Huber_V001(int lpm, double pituus)
        {
            // The cylinder volume π/4·lpm²·pituus is divided by 1000. For lpm 20 and pituus 100
            // this gives 400·0.25·π·100/1000 ≈ 31.42, and checked makes an overflowing square
            // throw.
            return checked(lpm * lpm) * 0.25d * PI * pituus / 1000.0d;
        }

        protected internal double KatkaistuKartio_V001(int Pituus_cm, int Lpm1_mm, int Lpm2_mm)
        {
            // The frustum formula π·h/12·(d1²+d1·d2+d2²) is scaled down by 1000, and equal
            // diameters reduce it to the cylinder case.
            return PI * Pituus_cm / 12.0d * checked(Lpm1_mm * Lpm1_mm + Lpm1_mm * Lpm2_mm + Lpm2_mm * Lpm2_mm) / 1000.0d;
        }

        protected internal int tpf_tyviProfiiliFunktio_V001(int wLpmD13_mm, int iEtaisyys_cm, List<string> tk)
        {
            double a, b, c;
            int i;
            double l, tj, o;
            double[] rawcon = new double[13];
            lantevanLib_HqcHandling hqcHandling = new lantevanLib_HqcHandling();
            l = wLpmD13_mm / 10.0d;
            tj = l;
            o = iEtaisyys_cm / 100.0d;
            // tk needs at least twelve entries: 0–4 feed a, 5–8 feed b and 9–11 feed c.
            for (i = 0; i <= 11; i++)
                rawcon[i] = hqcHandling.GetDouble(tk[i]);
            // The polynomials use a diameter capped at 45, while tj keeps the uncapped value that
            // scales the result.
            if (l > 45)
            {
                l = 45;
            }

            a = rawcon[0] + (rawcon[1] * l) + (rawcon[2] * l * l) + (rawcon[3] * l * l * l) + (rawcon[4] * l * l * l * l);
            b = rawcon[5] + (rawcon[6] * l) + (rawcon[7] * l * l) + (rawcon[8] * l * l * l);
            c = rawcon[9] + (rawcon[10] * l) + (rawcon[11] * l * l);
            // At iEtaisyys_cm 130, 1.3 − o is 0, so for positive c the correction vanishes and the
            // result equals wLpmD13_mm.
            return checked((int)System.Math.Round((1.0d + ((a * (1.3D - o)) + (b * System.Math.Pow(1.3D - o, c))) / 100.0d) * tj * 10.0d));
        }

        protected internal int GetRandom_V001(int Min, int Max)
        {
            // Lazy creation and every draw under a lock, since parallel calls share one Random
            // instance.
            lock (rndInitLock)
            {
                if (rnd == null)
                {
                    rnd = new System.Random();
                }

                // Max is exclusive, so (1, 6) yields 1 to 5.
                return rnd.Next(Min, Max);
            }
        }
    }
}
