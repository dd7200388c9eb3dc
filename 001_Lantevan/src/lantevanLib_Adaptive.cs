/*
 * Builds the list of positions and values to hand on for control measurement for each stem of a
 * harvest XML document, and can write those lists back into the document. adaptiveMain loads the
 * settings file and sets the log directory. It then runs one of two modes. The adaptive mode
 * starts from fixed-spacing standard points in each log and adds extra points picked by Rules 1 to
 * 3 from the stem's position table and raw data, then marks or drops extras by trend filter,
 * forbidden zone, shared position and safe zone. The 10 cm mode adds every row of the first stem's
 * table. Working tables are instance fields rebuilt for each stem, and the finished table of each
 * stem is kept by stem number for addAdaptiveExtension.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using Lantevan.My;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Application = Microsoft.Office.Interop.Excel.Application;
using InternalXmlHelper = Lantevan.My.InternalXmlHelper;

namespace Lantevan;

/// <summary>
/// Keeps its working tables as instance fields that are cleared and refilled for each stem, so
/// after a run they describe only the last stem processed.
/// </summary>
public class lantevanLib_Adaptive
{
	/// <summary>
	/// Written into the saved settings file and into the version attribute of each Adaptive element
	/// that addAdaptiveExtension adds.
	/// </summary>
	private const string VERSIO = "0.4.0";
	/// <summary>
	/// Filled by muodostaM_taulukot from the log measurements of category Machine (M1A), Operator
	/// (M2A) and Auditor (M3A), in document order.
	/// </summary>
	private List<defMKAdaptiivinen2> M1A;
	private List<defMKAdaptiivinen2> M2A;
	private List<defMKAdaptiivinen2> M3A;

	/// <summary>
	/// Standard points of the current stem at stem positions; its lpm field holds the 1-based log
	/// number, not a measured value (see item4 in the adaptive builder).
	/// </summary>
	private List<defMittakohdat> taulukko6;

	/// <summary>
	/// Machine-category control points of the current stem, shifted to stem positions by the summed
	/// lengths of earlier logs.
	/// </summary>
	private List<defMittakohdat> taulukko7;

	/// <summary>
	/// Operator-category points paired by index with taulukko7; a 0/0 row stands in where the
	/// pairing fails, so both lists keep the same length.
	/// </summary>
	private List<defMittakohdat> taulukko8;

	/// <summary>
	/// Auditor-category points, built the same way as taulukko8; makeExcel compares their positions
	/// with taulukko6 to split standard and extra columns.
	/// </summary>
	private List<defMittakohdat> taulukko9;

	/// <summary>
	/// Main result table of the current stem: standard points plus chosen extras, each with its log
	/// number and position in the log. Both modes finish it sorted by position.
	/// </summary>
	private List<defAdaptiivnen3> taulukko10;

	/// <summary>
	/// Finished tables keyed by the stem number string made from sRunkoNro; addAdaptiveExtension
	/// looks them up by the StemKey text, so the two must match for a hit.
	/// </summary>
	private Dictionary<string, List<defAdaptiivnen3>> runkojenMittakohdat;

	/// <summary>
	/// Comma-separated lines that makeExcel writes from worksheet row 3 down; cleared for each
	/// stem.
	/// </summary>
	private List<string> data;
	/// <summary>
	/// Copy of the current stem's wMotoTaulukkoMk/wMotoTaulukkoLpm pairs; Rule 2 and Rule 3 compare
	/// raw values against it, so it must be filled before they run.
	/// </summary>
	private List<defMittakohdat> suodatetut10cmLapimitat;

	/// <summary>
	/// All zero and false until lueAdaptiivinenXML loads or creates the settings file.
	/// </summary>
	public defAdaptiivinenSettings gAdaptiveSettings;

	/// <summary>
	/// Directory that adaptive.log is written to; logAdaptive does nothing until this names an
	/// existing directory.
	/// </summary>
	protected internal string gLogFilePath;

	protected internal string xmlFile;

	/// <summary>
	/// Standard marks fixed-spacing points, Extra marks points added by the rules in adaptive mode,
	/// and Other marks table rows added in 10 cm mode.
	/// </summary>
	public enum eMkTyypit
	{
		Standard,
		Extra,
		Userdefined,
		Other
	}

	/// <summary>
	/// Stored with each point and written by name into the rule attribute of the extension;
	/// standard marks fixed-spacing points and cm10 marks points of the 10 cm mode.
	/// </summary>
	public enum rules
	{
		standard,
		Rules_1,
		Rules_2,
		Rules_3,
		Rules_4_notInUse,
		Rules_5_notInUse,
		cm10
	}

	/// <summary>
	/// Filter_1 is set by adaptive_filter1 and Filter_3 by Rule 3; in the final pass a point whose
	/// filter is not none is removed unless simulator and extraAttributes are both set.
	/// </summary>
	public enum filters
	{
		none,
		Filter_1,
		Filter_2_notInUse,
		Filter_3,
		Filter_4_notInUse,
		Filter_5_notInUse
	}

	/// <summary>
	/// adaptiveMain dispatches on this value; normal runs neither mode and leaves diametertable
	/// untouched.
	/// </summary>
	public enum caliperMeasuremntTypes
	{
		normal,
		adaptive,
		cm10
	}

	public enum caliperMeasures
	{
		Measured,
		Unmeasured,
		Skipped
	}

	/// <summary>
	/// Read and written with XmlSerializer, so the public field names are the element names in the
	/// settings file; renaming a field makes older files load it as its default.
	/// </summary>
	[Serializable]
	public struct defAdaptiivinenSettings
	{
		public string version;

		public bool enabled;

		public bool logFile;

		public bool makeExcel;

		public bool showExcel;

		public caliperMeasuremntTypes caliperMeasurementType;

		/// <summary>
		/// Positions at or below this value never become extra points, and Rule 2 only counts
		/// positions at or above it.
		/// </summary>
		public int adaptiveStartLength;

		/// <summary>
		/// Raw-data spacing passed to lueRawData for slope logging only; raw positions that are not
		/// multiples of it are skipped, and zero would make that modulo test throw.
		/// </summary>
		public int rawDataStep;

		public bool rule_1_enabled;

		public bool rule_2_enabled;

		public bool rule_3_enabled;

		/// <summary>
		/// Counter value, in steps of 10 per matching raw position, at which Rule 2 starts choosing
		/// points.
		/// </summary>
		public int rule_2_range;

		/// <summary>
		/// Extra span above rule_2_range in which Rule 2 keeps choosing; once the counter reaches
		/// range plus this, it starts over at 0.
		/// </summary>
		public int rule_2_continueRange;

		/// <summary>
		/// Rule 2 resets its counter when the raw value exceeds the table value by more than this;
		/// a smaller or negative difference counts as a match.
		/// </summary>
		public int rule_2_MinDiamDifference;

		/// <summary>
		/// Number of raw points taken on each side for the moving slope log; 0 turns that log off.
		/// </summary>
		public int slopeRange;

		/// <summary>
		/// Distance along the stem around each standard point in which a directly neighbouring
		/// non-standard point is removed.
		/// </summary>
		public int standardPointSafeZone;

		/// <summary>
		/// When false, a rule point at a stem position already taken by an earlier added extra is
		/// skipped.
		/// </summary>
		public bool allowDublicate;

		public bool filter1_enabled;

		/// <summary>
		/// Trend-filter tolerance in thousandths of the point's value: 30 lets the trend line fall
		/// 3% below the value before the point is marked.
		/// </summary>
		public int filter1_limit;

		public int filter1_activation;

		public bool filter1_rule_1;

		public bool filter1_rule_3;

		public bool extraAttributes;

		public string info;

		/// <summary>
		/// Non-standard points whose position within their log is below this are removed; 0 removes
		/// none.
		/// </summary>
		public int logForbittenZone;
	}

	/// <summary>
	/// One point of the result table: mkRunko is the position along the stem, mkPolkky the position
	/// within its log, and Polkky the 1-based log number.
	/// </summary>
	public struct defAdaptiivnen3
	{
		public eMkTyypit mkTyyppi;

		public filters mkFilter;

		public rules mkRule;

		public int mkRunko;

		public int mkPolkky;

		public int Polkky;

		public int lpm;
	}

	/// <summary>
	/// Log record; RunkoInd ties it to its stem, wMotoPituus_cm sets where its points go, and iTyvi
	/// 0 or 1 moves its first point to 50 or 130.
	/// </summary>
	[Serializable]
	public struct defHCL3_polkky
	{
		public int RunkoInd;

		public char[] sPtl;

		public byte iRunkolaji;

		public short wMotoPituus_cm;

		public ushort wMotoTilavuus_dm3;

		public short wMotoLpm;

		public byte iTyvi;
	}

	/// <summary>
	/// Stem record; wMotoTaulukkoMk and wMotoTaulukkoLpm are parallel arrays of positions and
	/// values, and LpmTaulukkoKoko is the row count used when copying them into diametertable.
	/// </summary>
	[Serializable]
	public struct defHCL3_runko
	{
		public byte RunkoInd;

		public byte iMitattu;

		public byte iTiedosto;

		public byte iPolkkyKpl;

		public byte iPuulaji;

		public byte iSatunnaisRunko;

		public byte iRunkoApu;

		public char[] sPuulaji;

		public char[] sRunkoNro;

		public short[] tpfKertoimet;

		public short LpmTaulukkoKoko;

		public short[] wMotoTaulukkoLpm;

		public short[] wMotoTaulukkoMk;
	}

	/// <summary>
	/// Control measurement read from a log: Mk and Lpm come from the diameterPosition attribute and
	/// element value, pInd is the 1-based log number, and mkInd the entry's order within its
	/// category.
	/// </summary>
	private struct defMKAdaptiivinen2
	{
		public int rInd;

		public int pInd;

		public int Mk;

		public int Lpm;

		public int mkInd;
	}

	/// <summary>
	/// Position/value pair used by most working tables; rule and filter are set only by the rule
	/// methods.
	/// </summary>
	protected internal struct defMittakohdat
	{
		public int mk;

		public int lpm;

		public rules rule;

		public filters filter;
	}

	/// <summary>
	/// Creates every list empty so the methods can clear and fill them without null checks.
	/// </summary>
	public lantevanLib_Adaptive()
	{
		M1A = new List<defMKAdaptiivinen2>();
		M2A = new List<defMKAdaptiivinen2>();
		M3A = new List<defMKAdaptiivinen2>();
		taulukko6 = new List<defMittakohdat>();
		taulukko7 = new List<defMittakohdat>();
		taulukko8 = new List<defMittakohdat>();
		taulukko9 = new List<defMittakohdat>();
		taulukko10 = new List<defAdaptiivnen3>();
		runkojenMittakohdat = new Dictionary<string, List<defAdaptiivnen3>>();
		data = new List<string>();
		suodatetut10cmLapimitat = new List<defMittakohdat>();
		gAdaptiveSettings = default(defAdaptiivinenSettings);
		gLogFilePath = "";
		xmlFile = "";
	}

	public string getVersion()
	{
		return VERSIO;
	}

	/// <summary>
	/// Counts the points placed at one-metre spacing before the last point; the callers loop
	/// 0..mkKpl inclusive, so a log gets mkKpl spaced points plus one end point. Example: 430 gives
	/// floor(4.295) = 4, and exactly 400 gives floor(3.995) = 3.
	/// </summary>
	private int adaptive_getMkKpl(int pituus_cm)
	{
		return (int)Math.Floor((pituus_cm - 0.5) / 100.0);
	}

	/// <summary>
	/// Places the last point of a log: halfway into the part beyond the last whole metre, or 50
	/// before the end when the length is whole metres. Example: 430 gives 400 + floor(30 / 2) =
	/// 415, and 400 gives 350.
	/// </summary>
	private int adaptive_getViimMK(int pituus_cm)
	{
		int result = 0;
		int metrit = (int)Math.Round(Math.Floor(pituus_cm / 100.0) * 100.0);
		if (metrit != pituus_cm)
		{
			result = checked(metrit + Conversions.ToInteger(Math.Floor((pituus_cm - metrit) / 2.0)));
		}
		else
		{
			result = checked(metrit - 50);
		}
		return result;
	}

	/// <summary>
	/// Point number 0 sits at 50 or 130 depending on Tyvi (0 for any other Tyvi value); later
	/// points sit at the middle of their interval. Example with spacing 100: point 2 is 2 * 100 +
	/// 50 = 250.
	/// </summary>
	private int adaptive_laskeMittausKohta(int Mittauskohta, int MittauskohtienVali, int Tyvi, string CountryCode, int Polkky)
	{
		int result = 0;
		if (Mittauskohta == 0)
		{
			if (Tyvi == 0)
			{
				result = 50;
			}
			if (Tyvi == 1)
			{
				result = 130;
			}
		}
		else
		{
			result = checked(Mittauskohta * MittauskohtienVali + Conversions.ToInteger(MittauskohtienVali / 2.0));
		}
		return result;
	}

	/// <summary>
	/// Reads the value at position mk from a table sorted by position. Between two rows that each
	/// lie within 10 of mk, it interpolates using mk % 10 as the offset, so rows are expected at
	/// multiples of 10. Example: rows (100, 250) and (110, 240) with mk 105 give 250 - 10 / 10 * 5
	/// = 245. A wider gap returns 0, a position past the last row returns the last value, and one
	/// before the first row returns 0.
	/// </summary>
	private int adaptive_getDiameter(int mk, List<defMittakohdat> taulukko)
	{
		int result = 0;
		// With an empty table the loop does not run, and the check after it still reads row 0, so
		// the table needs at least one row.
		int viimeinenPari = checked(taulukko.Count - 2);
		int i;
		for (i = 0; i <= viimeinenPari; i = checked(i + 1))
		{
			if (mk >= taulukko[i].mk & mk < taulukko[checked(i + 1)].mk)
			{
				int alaMk = taulukko[i].mk;
				int ylaMk = taulukko[checked(i + 1)].mk;
				int siirto = 0;
				if (checked(mk - alaMk <= 10 & ylaMk - mk <= 10))
				{
					siirto = mk % 10;
					result = checked((int)Math.Round(taulukko[i].lpm - (taulukko[i].lpm - taulukko[i + 1].lpm) / 10.0 * siirto));
					break;
				}
				result = -1;
				break;
			}
		}
		// After no match the loop leaves i at the last row, so a position beyond the table takes
		// that row's value.
		if (result == 0 & mk > taulukko[i].mk)
		{
			result = taulukko[i].lpm;
		}
		if (result == -1)
		{
			result = 0;
		}
		return result;
	}

	/// <summary>
	/// Clears rawData, then fills it from the raw-measurement stem data whose StemKey equals
	/// stemNumber by ordinal comparison. It keeps the Average DiameterValue entries whose position
	/// is a multiple of askel, in document order.
	/// </summary>
	private void lueRawData(ref List<defMittakohdat> rawData, XDocument doc, string stemNumber, int startPoint, int endPoint, int askel)
	{
		rawData.Clear();
		IEnumerable<XElement> runko = from stem in doc.Descendants(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("Extension", "urn:skogforsk:stanford2010")).Elements(XName.Get("Ponsse", "http://www.ponsse.com"))
			.Elements(XName.Get("HarvestingQualityRawMeasurementsExtension", "http://www.ponsse.com"))
			.Elements(XName.Get("Stems", "http://www.ponsse.com"))
			.Elements(XName.Get("HarvestingQualityRawMeasurementsStemData", "http://www.ponsse.com"))
			where Operators.CompareString(InternalXmlHelper.get_Value(stem.Elements(XName.Get("StemKey", "http://www.ponsse.com"))), stemNumber, TextCompare: false) == 0
			select stem;
		IEnumerable<XElement> keskiarvot = from Diameters in runko.Elements(XName.Get("RawDiameters", "http://www.ponsse.com")).Elements(XName.Get("DiameterValue", "http://www.ponsse.com"))
			where Operators.CompareString(InternalXmlHelper.get_AttributeValue(Diameters, XName.Get("diameterMeasurementCategory", "")), "Average", TextCompare: false) == 0
			select Diameters;
		foreach (XElement item in keskiarvot)
		{
			// Conversions.ToInteger throws if the attribute or value is not numeric, and that
			// exception leaves rawData partly filled.
			int mk = Conversions.ToInteger(InternalXmlHelper.get_AttributeValue(item, XName.Get("diameterPosition", "")));
			int lpm = Conversions.ToInteger(item.Value);
			// With askel 10, raw entries at 205 are dropped and those at 200 and 210 kept; askel 0
			// would throw here.
			if (mk % askel == 0)
			{
				defMittakohdat mittakohta = new defMittakohdat
				{
					mk = mk,
					lpm = lpm
				};
				rawData.Add(mittakohta);
			}
		}
	}

	/// <summary>
	/// Clears M1A, M2A and M3A, then walks the logs of the stem whose StemKey matches and reads
	/// each log's Average ControlLogDiameter values once for each of the three measurement
	/// categories.
	/// </summary>
	private void muodostaM_taulukot(XDocument doc, string stemNumber)
	{
		// One running index per category, kept across all logs of the stem, so an entry's mkInd is
		// its position within its own category list.
		int[] mkIndeksit = new int[3];
		string[] kategoriat = new string[3] { "Machine", "Operator", "Auditor" };
		int kategoria = 0;
		M1A.Clear();
		M2A.Clear();
		M3A.Clear();
		IEnumerable<XElement> runko = from stem in doc.Descendants(XName.Get("Stem", "urn:skogforsk:stanford2010"))
			where Operators.CompareString(InternalXmlHelper.get_Value(stem.Elements(XName.Get("StemKey", "urn:skogforsk:stanford2010"))), stemNumber, TextCompare: false) == 0
			select stem;
		checked
		{
			if (runko.Any())
			{
				// Logs are numbered from 1 in document order; that number becomes pInd and is
				// matched later against the log counter of the adaptive builder.
				IEnumerable<XElement> polkyt = runko.Elements(XName.Get("SingleTreeProcessedStem", "urn:skogforsk:stanford2010")).Elements(XName.Get("Log", "urn:skogforsk:stanford2010"));
				int polkkyKpl = polkyt.Count();
				for (int i = 1; i <= polkkyKpl; i++)
				{
					kategoria = 0;
					do
					{
						IEnumerable<XElement> mittaukset = from log in polkyt.ElementAt(i - 1).Elements(XName.Get("LogMeasurement", "urn:skogforsk:stanford2010"))
							where Operators.CompareString(InternalXmlHelper.get_AttributeValue(log, XName.Get("logMeasurementCategory", "")), kategoriat[kategoria], TextCompare: false) == 0
							select log;
						IEnumerable<XElement> diameters = from Diameters in mittaukset.Elements(XName.Get("ControlLogDiameter", "urn:skogforsk:stanford2010"))
							where Operators.CompareString(InternalXmlHelper.get_AttributeValue(Diameters, XName.Get("diameterMeasurementCategory", "")), "Average", TextCompare: false) == 0
							select Diameters;
						foreach (XElement item in diameters)
						{
							defMKAdaptiivinen2 mittaus = default(defMKAdaptiivinen2);
							mittaus.Mk = Conversions.ToInteger(InternalXmlHelper.get_AttributeValue(item, XName.Get("diameterPosition", "")));
							mittaus.Lpm = Conversions.ToInteger(item.Value);
							// rInd is set to 1 for every entry, and the adaptive builder compares
							// it with the log's RunkoInd, so these entries are matched only to
							// logs with RunkoInd 1.
							mittaus.rInd = 1;
							mittaus.pInd = i;
							// mkInd is a running counter of each category's own. Entries from
							// different lists are paired by comparing this value.
							mittaus.mkInd = mkIndeksit[kategoria];
							mkIndeksit[kategoria] = checked(mkIndeksit[kategoria] + 1);
							if (kategoria == 0)
							{
								M1A.Add(mittaus);
							}
							if (kategoria == 1)
							{
								M2A.Add(mittaus);
							}
							if (kategoria == 2)
							{
								M3A.Add(mittaus);
							}
						}
						kategoria = checked(kategoria + 1);
					}
					while (kategoria <= 2);
				}
			}
		}
	}

	/// <summary>
	/// Copies every row of the stem's position table into suodatetut10cmLapimitat, taking the row
	/// count from the wMotoTaulukkoMk array, so the value array must be at least as long.
	/// </summary>
	protected void muodosta10SuodatetutTaulukko(List<defHCL3_runko> rungot, int runkoInd)
	{
		suodatetut10cmLapimitat.Clear();
		int num = checked(rungot[runkoInd].wMotoTaulukkoMk.Count() - 1);
		for (int i = 0; i <= num; i = checked(i + 1))
		{
			defMittakohdat item = new defMittakohdat
			{
				mk = rungot[runkoInd].wMotoTaulukkoMk[i],
				lpm = rungot[runkoInd].wMotoTaulukkoLpm[i]
			};
			suodatetut10cmLapimitat.Add(item);
		}
	}

	/// <summary>
	/// Builds the 10 cm mode table for stem rInd. Standard points are placed in each log as in
	/// adaptive mode. Every table row is then added as an Other/cm10 point unless a standard point
	/// sits at the same log and position. diametertable is the interpolation input for the standard
	/// points and is then overwritten with the result in blocks per log.
	/// </summary>
	protected internal void muodostaTasavalisetMittakohdat(ref List<defHCL3_runko> r, List<defHCL3_polkky> p, int rInd, int vali, ref List<defMittakohdat> diametertable, bool simulator)
	{
		List<defAdaptiivnen3> vakioPisteet = new List<defAdaptiivnen3>();
		List<defAdaptiivnen3> lisaPisteet = new List<defAdaptiivnen3>();
		vakioPisteet.Clear();
		lisaPisteet.Clear();
		int edellistenPituus = 0;
		int polkky = 1;
		int edellinenRunko = -1;
		List<int> pituudet = new List<int>();
		pituudet.Clear();
		int num4 = checked(p.Count - 1);
		for (int i = 0; i <= num4; i = checked(i + 1))
		{
			// Only logs of this stem are placed; the stem needs at least one log, since
			// pituudet[0] is read after the loop.
			if (r[rInd].RunkoInd == p[i].RunkoInd)
			{
				int pituus_cm = p[i].wMotoPituus_cm;
				int mkPolkky = 0;
				int mkKpl = adaptive_getMkKpl(pituus_cm);
				int lapimitta = 0;
				defAdaptiivnen3 piste = default(defAdaptiivnen3);
				// edellistenPituus holds the summed length of earlier logs of this stem, so mkPolkky +
				// edellistenPituus is the position along the stem.
				edellinenRunko = p[i].RunkoInd;
				for (int j = 0; j <= mkKpl; j = checked(j + 1))
				{
					if (j < mkKpl)
					{
						mkPolkky = adaptive_laskeMittausKohta(j, 100, p[i].iTyvi, "0", polkky);
						lapimitta = adaptive_getDiameter(checked(mkPolkky + edellistenPituus), diametertable);
					}
					else
					{
						mkPolkky = adaptive_getViimMK(pituus_cm);
						lapimitta = adaptive_getDiameter(checked(mkPolkky + edellistenPituus), diametertable);
					}
					piste.mkRunko = checked(mkPolkky + edellistenPituus);
					piste.mkPolkky = mkPolkky;
					piste.Polkky = polkky;
					piste.lpm = lapimitta;
					piste.mkTyyppi = eMkTyypit.Standard;
					piste.mkRule = rules.standard;
					vakioPisteet.Add(piste);
				}
				pituudet.Add(pituus_cm);
				edellistenPituus = checked(edellistenPituus + pituus_cm);
			}
			// Counts logs per stem; this assumes a stem's logs are next to each other in p.
			// Example with stems 2,1,1,2 and rInd pointing at stem 1: the first log resets to 1,
			// the two matches use 1 and 2, and the last log resets again.
			if (edellinenRunko == p[i].RunkoInd)
			{
				polkky = checked(polkky + 1);
			}
			if (edellinenRunko != p[i].RunkoInd)
			{
				polkky = 1;
			}
		}
		// Table rows are assigned to logs by running start and end positions; rows past the last
		// log's end stay in the last log.
		int polkkyInd = 0;
		int polkynLoppu = pituudet[0];
		int polkynAlku = 0;
		int num15 = checked(r[rInd].wMotoTaulukkoMk.Count() - 1);
		for (int i = 0; i <= num15; i = checked(i + 1))
		{
			defAdaptiivnen3 lisaPiste = default(defAdaptiivnen3);
			int mkRunko = r[rInd].wMotoTaulukkoMk[i];
			int lpm = r[rInd].wMotoTaulukkoLpm[i];
			// Moves to the next log once the stem position passes the end of the current one.
			// polkynAlku is that log's start, so mkPolkky is measured from the start of the log.
			if (mkRunko > polkynLoppu & polkkyInd < checked(pituudet.Count - 1))
			{
				polkynAlku = checked(polkynAlku + pituudet[polkkyInd]);
				polkkyInd = checked(polkkyInd + 1);
				polkynLoppu = checked(polkynLoppu + pituudet[polkkyInd]);
			}
			lisaPiste.mkRunko = mkRunko;
			// Example with logs of 430 and 500: row 440 passes 430, so it goes to log 2 at 440 -
			// 430 = 10, while a row exactly at 430 stays in log 1 at 430.
			lisaPiste.mkPolkky = checked(mkRunko - polkynAlku);
			lisaPiste.Polkky = checked(polkkyInd + 1);
			lisaPiste.lpm = lpm;
			lisaPiste.mkTyyppi = eMkTyypit.Other;
			lisaPiste.mkRule = rules.cm10;
			bool loytyi = false;
			// Exact match on log number and position within the log; a standard point and a row 5
			// apart are both kept.
			foreach (defAdaptiivnen3 vakioPiste in vakioPisteet)
			{
				if (vakioPiste.Polkky == lisaPiste.Polkky & vakioPiste.mkPolkky == lisaPiste.mkPolkky)
				{
					loytyi = true;
					break;
				}
			}
			if (!loytyi)
			{
				lisaPisteet.Add(lisaPiste);
			}
		}
		taulukko10.Clear();
		taulukko10.AddRange(vakioPisteet);
		taulukko10.AddRange(lisaPisteet);
		// The query keeps the earlier list as its source, so the ElementAtOrDefault calls below
		// read the same sorted order as the new taulukko10, re-sorting on each call.
		IOrderedEnumerable<defAdaptiivnen3> jarjestetty = from x in taulukko10
			orderby x.Polkky, x.mkPolkky
			select x;
		taulukko10 = jarjestetty.ToList();
		List<int> mkSarake = new List<int>();
		List<int> lpmSarake = new List<int>();
		// Output layout: -1 opens the first log, -n opens log n, 9999 closes the table, and all
		// markers carry value 0. Example: points (log 1, 50), (1, 150), (2, 50) give positions -1,
		// 50, 150, -2, 50, 9999.
		int nykyinenPolkky = 1;
		mkSarake.Add(-1);
		lpmSarake.Add(0);
		int num18 = checked(taulukko10.Count - 1);
		for (int i = 0; i <= num18; i = checked(i + 1))
		{
			if (jarjestetty.ElementAtOrDefault(i).Polkky == nykyinenPolkky)
			{
				mkSarake.Add(jarjestetty.ElementAtOrDefault(i).mkPolkky);
				lpmSarake.Add(jarjestetty.ElementAtOrDefault(i).lpm);
				continue;
			}
			mkSarake.Add(checked(jarjestetty.ElementAtOrDefault(i).Polkky * -1));
			lpmSarake.Add(0);
			nykyinenPolkky = jarjestetty.ElementAtOrDefault(i).Polkky;
			mkSarake.Add(jarjestetty.ElementAtOrDefault(i).mkPolkky);
			lpmSarake.Add(jarjestetty.ElementAtOrDefault(i).lpm);
		}
		// End marker, so a reader of diametertable can stop without knowing the row count.
		mkSarake.Add(9999);
		lpmSarake.Add(0);
		// Cleared only here because the standard points above still read the stem table from it
		// through adaptive_getDiameter.
		diametertable.Clear();
		int num19 = checked(mkSarake.Count - 1);
		for (int i = 0; i <= num19; i = checked(i + 1))
		{
			defMittakohdat rivi = new defMittakohdat
			{
				mk = mkSarake[i],
				lpm = lpmSarake[i]
			};
			diametertable.Add(rivi);
		}
	}

	/// <summary>
	/// Rule 3 chooses from the candidate list taulukko2 that Rule 1 builds, so it must run after
	/// Rule 1. A row is a candidate if it comes exactly 10 after the previous candidate position
	/// and neither of the two previous rows was chosen. A chosen point moves 10 further along when
	/// the raw value there equals the table value. Otherwise the point is marked Filter_3 when its
	/// own raw and table values differ. taulukko3 must be empty on entry, since it is read by index
	/// as the loop fills it.
	/// </summary>
	protected void adaptiivinen_Rule_3(List<defHCL3_runko> rungot, int runkoInd, ref List<defMittakohdat> taulukko1, ref List<defMittakohdat> taulukko2, ref List<defMittakohdat> taulukko3, XDocument doc, string stemNumber)
	{
		List<defMittakohdat> raakaData = new List<defMittakohdat>();
		// Raw values at 10 cm steps; positions missing from the raw data read as 0 in the
		// comparisons below.
		lueRawData(ref raakaData, doc, stemNumber, 0, 9999, 10);
		defMittakohdat valinta = default(defMittakohdat);
		int num = checked(taulukko2.Count - 1);
		for (int i = 0; i <= num; i = checked(i + 1))
		{
			int mk = taulukko2[i].mk;
			valinta.mk = 0;
			valinta.lpm = 0;
			int edellinenMk = 0;
			int edellinenValinta = 0;
			int toissaValinta = 0;
			if (i > 0)
			{
				edellinenMk = taulukko2[checked(i - 1)].mk;
				edellinenValinta = taulukko3[checked(i - 1)].lpm;
			}
			if (i > 1)
			{
				toissaValinta = taulukko3[checked(i - 2)].lpm;
			}
			// Unchosen rows hold value 0, so a zero sum means no choice in the last two rows; a
			// chosen point therefore blocks the next two rows.
			if (checked(mk - edellinenMk == 10 & edellinenValinta + toissaValinta == 0))
			{
				bool siirretty = false;
				valinta.mk = mk;
				valinta.lpm = rungot[runkoInd].wMotoTaulukkoLpm[i];
				valinta.rule = rules.Rules_3;
				valinta.filter = filters.none;
				// The move is only tried when at least two candidate rows follow, so the row at i
				// + 1 exists for the moved value.
				if (i < checked(taulukko2.Count - 2))
				{
					mk = checked(mk + 10);
					int num5 = checked(suodatetut10cmLapimitat.Count - 1);
					for (int j = 0; j <= num5; j = checked(j + 1))
					{
						if (suodatetut10cmLapimitat[j].mk == mk)
						{
							int lpm = suodatetut10cmLapimitat[j].lpm;
							int raakaLpm = 0;
							int num7 = checked(raakaData.Count - 1);
							for (int k = 0; k <= num7; k = checked(k + 1))
							{
								if (raakaData[k].mk == mk)
								{
									raakaLpm = raakaData[k].lpm;
									break;
								}
							}
							// A raw value that differs, or is missing (raakaLpm stays 0), keeps the
							// point at its original position.
							if (lpm != raakaLpm)
							{
								break;
							}
							valinta.mk = mk;
							valinta.lpm = rungot[runkoInd].wMotoTaulukkoLpm[checked(i + 1)];
							valinta.rule = rules.Rules_3;
							valinta.filter = filters.none;
							siirretty = true;
							break;
						}
					}
					// Not moved, either because no table row sits 10 further on or because the raw
					// value there differs, so the point's own position is checked instead.
					if (!siirretty)
					{
						int omaRaakaLpm = 0;
						int omaLpm = suodatetut10cmLapimitat[i].lpm;
						mk = taulukko2[i].mk;
						int num9 = checked(raakaData.Count - 1);
						for (int l = 0; l <= num9; l = checked(l + 1))
						{
							if (raakaData[l].mk == mk)
							{
								omaRaakaLpm = raakaData[l].lpm;
								break;
							}
						}
						if (omaRaakaLpm != omaLpm)
						{
							valinta.filter = filters.Filter_3;
						}
					}
				}
			}
			taulukko3.Add(valinta);
		}
		// Unchosen rows are dropped only now; during the loop taulukko3 had to stay aligned with
		// taulukko2 by index.
		taulukko3.RemoveAll(delegate(defMittakohdat o)
		{
			return o.mk == 0;
		});
		// The rule is computed even when disabled and its result discarded, so the later merge
		// sees no Rule 3 points.
		if (!gAdaptiveSettings.rule_3_enabled)
		{
			taulukko3.Clear();
		}
	}

	/// <summary>
	/// Rule 1 fills three lists in step with the stem's table rows, leaving out the last two.
	/// taulukko1 holds each position with the fall in value from the row before. taulukko2 keeps
	/// the position only when that fall is positive. taulukko3 holds the points chosen from
	/// taulukko2 by the same spacing test that Rule 3 uses. The three lists are appended to, so the
	/// caller clears them first.
	/// </summary>
	protected void adaptiivinen_Rule_1(List<defHCL3_runko> rungot, int runkoInd, ref List<defMittakohdat> taulukko1, ref List<defMittakohdat> taulukko2, ref List<defMittakohdat> taulukko3)
	{
		int num = checked(rungot[runkoInd].wMotoTaulukkoMk.Count() - 1);
		for (int i = 0; i <= num; i = checked(i + 1))
		{
			// The last two rows are left out, so taulukko1 and taulukko2 have Count - 2 entries
			// and index i still matches table row i.
			if (i >= checked(rungot[runkoInd].wMotoTaulukkoMk.Count() - 2))
			{
				continue;
			}
			int mk = 0;
			short lpm = 0;
			if (i > 0)
			{
				mk = rungot[runkoInd].wMotoTaulukkoMk[i];
				// Fall from the previous row to this one; positive when the value decreases along
				// the stem.
				lpm = checked((short)unchecked(rungot[runkoInd].wMotoTaulukkoLpm[checked(i - 1)] - rungot[runkoInd].wMotoTaulukkoLpm[i]));
			}
			else
			{
				// Row 0 has no previous row, so it gets position 0 and its own value, which rules
				// it out as a spacing match below.
				mk = 0;
				lpm = rungot[runkoInd].wMotoTaulukkoLpm[i];
			}
			defMittakohdat lasku = default(defMittakohdat);
			lasku.mk = mk;
			lasku.lpm = lpm;
			taulukko1.Add(lasku);
			defMittakohdat laskeva = default(defMittakohdat);
			// A rising or flat row has its position zeroed, which breaks the 10-step spacing test
			// for it and the row after it.
			if (lpm > 0)
			{
				laskeva.mk = mk;
			}
			else
			{
				laskeva.mk = 0;
			}
			laskeva.lpm = lpm;
			taulukko2.Add(laskeva);
		}
		int num2 = checked(taulukko2.Count - 1);
		for (int i = 0; i <= num2; i = checked(i + 1))
		{
			int laskevaMk = taulukko2[i].mk;
			defMittakohdat valinta = default(defMittakohdat);
			valinta.mk = 0;
			valinta.lpm = 0;
			int edellinenMk = 0;
			int edellinenValinta = 0;
			int toissaValinta = 0;
			if (i > 0)
			{
				edellinenMk = taulukko2[checked(i - 1)].mk;
				edellinenValinta = taulukko3[checked(i - 1)].lpm;
			}
			if (i > 1)
			{
				toissaValinta = taulukko3[checked(i - 2)].lpm;
			}
			// Example with a steady fall at 110, 120, 130, 140, 150: 110 fails (the row before has
			// position 0), 120 is chosen, 130 and 140 are blocked by it, and 150 is chosen again.
			if (checked(laskevaMk - edellinenMk == 10 & edellinenValinta + toissaValinta == 0))
			{
				valinta.mk = laskevaMk;
				valinta.lpm = rungot[runkoInd].wMotoTaulukkoLpm[i];
				valinta.rule = rules.Rules_1;
				valinta.filter = filters.none;
			}
			taulukko3.Add(valinta);
		}
		// Rows not chosen still have position 0 and are removed here after the look-back loop is
		// done.
		taulukko3.RemoveAll(delegate(defMittakohdat o)
		{
			return o.mk == 0;
		});
		if (!gAdaptiveSettings.rule_1_enabled)
		{
			taulukko3.Clear();
		}
	}

	/// <summary>
	/// Rule 2 walks the raw values at 10 cm steps from the second raw entry and appends chosen
	/// points to taulukko. At positions at or past adaptiveStartLength that also have a table row,
	/// a raw value no more than rule_2_MinDiamDifference above the table value adds 10 to a
	/// counter, and a larger one resets it. A point is chosen while the counter lies between
	/// rule_2_range and that plus rule_2_continueRange. A position with no table row resets
	/// everything.
	/// </summary>
	protected void adaptiivinen_Rule_2(ref List<defMittakohdat> taulukko, XDocument doc, string stemNumber)
	{
		int mk = 0;
		int lpm = 0;
		int tila = 0;
		int erotus = 0;
		int lask = 0;
		bool valittu = false;
		int adaptiveStartLength = gAdaptiveSettings.adaptiveStartLength;
		int rule_2_range = gAdaptiveSettings.rule_2_range;
		int lpmS = 0;
		List<defMittakohdat> raakaData = new List<defMittakohdat>();
		// Raw data is always read at step 10 here, because the counter adds 10 for each matching
		// position.
		lueRawData(ref raakaData, doc, stemNumber, 0, 9999, 10);
		logAdaptive($"[DEBUG]{"i",-4},{"mk",-4},{"lpm",-4},{"lpmS",-4},{"erotus",-6},{"lask",-4},{"rule",-4},{"valittu",-5}", timeStamp: true);
		int num7 = checked(raakaData.Count - 1);
		for (int i = 1; i <= num7; i = checked(i + 1))
		{
			valittu = false;
			lpmS = 0;
			mk = raakaData[i].mk;
			if (mk >= adaptiveStartLength)
			{
				int num8 = checked(suodatetut10cmLapimitat.Count - 1);
				for (int j = 0; j <= num8; j = checked(j + 1))
				{
					if (suodatetut10cmLapimitat[j].mk == mk)
					{
						lpmS = suodatetut10cmLapimitat[j].lpm;
						break;
					}
				}
				if (lpmS > 0)
				{
					lpm = raakaData[i].lpm;
					// The difference is raw minus table, so raw values below the table value
					// always count as matching.
					erotus = checked(lpm - lpmS);
					if (erotus > gAdaptiveSettings.rule_2_MinDiamDifference)
					{
						tila = 1;
						lask = 0;
					}
					if (erotus <= gAdaptiveSettings.rule_2_MinDiamDifference)
					{
						tila = 2;
						lask = checked(lask + 10);
					}
					// Example with range 30, continue range 0 and equal values from 200 on: the
					// counter reads 10, 20, 30, so 220 is chosen with the table value, and the
					// counter starts over.
					if (lask >= rule_2_range & lask <= checked(rule_2_range + gAdaptiveSettings.rule_2_continueRange))
					{
						tila = 4;
						valittu = true;
					}
				}
				else
				{
					lpm = 0;
					erotus = 0;
					lask = 0;
					tila = 0;
				}
			}
			if (valittu)
			{
				defMittakohdat valinta = default(defMittakohdat);
				valinta.mk = mk;
				valinta.lpm = lpmS;
				valinta.rule = rules.Rules_2;
				valinta.filter = filters.none;
				taulukko.Add(valinta);
			}
			logAdaptive($"[DEBUG]{i,-4},{mk,-4},{lpm,-4},{lpmS,-4},{erotus,-6},{lask,-4},{tila,-4},{valittu,-5}", timeStamp: true);
			// Resetting after the window makes choices repeat every range / 10 matching positions
			// along an unchanged stretch.
			if (lask >= checked(rule_2_range + gAdaptiveSettings.rule_2_continueRange))
			{
				lask = 0;
			}
		}
	}

	/// <summary>
	/// Least-squares line through rawSlope[alku..loppu]; it returns the slope and writes the
	/// intercept to vakio. Example: points (0, 10), (10, 8), (20, 6) give slope (3 * 200 - 30 * 24)
	/// / (3 * 500 - 900) = -0.2 and intercept (24 + 6) / 3 = 10.
	/// </summary>
	protected internal double adaptiivinen_Slope(List<defMittakohdat> rawSlope, int alku, int loppu, ref double vakio)
	{
		List<int> xArvot = new List<int>();
		List<int> yArvot = new List<int>();
		// The window is clipped at both ends, so points near the data edges use fewer values.
		if (loppu >= rawSlope.Count)
		{
			loppu = checked(rawSlope.Count - 1);
		}
		for (int i = alku; i <= loppu; i = checked(i + 1))
		{
			if (i >= 0)
			{
				xArvot.Add(rawSlope[i].mk);
				yArvot.Add(rawSlope[i].lpm);
			}
		}
		int count = xArvot.Count;
		double xSumma = xArvot.Sum();
		double ySumma = yArvot.Sum();
		double xySumma = 0.0;
		double x2Summa = 0.0;
		int num9 = checked(count - 1);
		for (int i = 0; i <= num9; i = checked(i + 1))
		{
			xySumma = checked((double)(xArvot[i] * yArvot[i]) + xySumma);
		}
		int num10 = checked(count - 1);
		for (int i = 0; i <= num10; i = checked(i + 1))
		{
			x2Summa += Math.Pow(xArvot[i], 2.0);
		}
		// With fewer than two points, or all positions equal, the denominator is 0 and the result
		// is NaN or infinite, since the division is done in double.
		double kulmakerroin = (count * xySumma - xSumma * ySumma) / (count * x2Summa - Math.Pow(xSumma, 2.0));
		vakio = (ySumma - kulmakerroin * xSumma) / count;
		return kulmakerroin;
	}

	/// <summary>
	/// Only logs a moving slope over ±slopeRange raw points for each position past
	/// adaptiveStartLength. No table is changed. askel is the raw step, used only for the logged
	/// window range.
	/// </summary>
	private void adaptiivinen_slopeLiukuva(XDocument doc, string StemNumber)
	{
		int askel = 0;
		List<defMittakohdat> raakaData = new List<defMittakohdat>();
		lueRawData(ref raakaData, doc, StemNumber, 0, 9999, gAdaptiveSettings.rawDataStep);
		logAdaptive($"[DEBUG] *************** SLOPE ***************");
		logAdaptive($"[DEBUG] {"mk",4},  {"slope",-10}");
		if (raakaData.Count > 1)
		{
			// Raw spacing taken from the first two entries; it is used only to print the window
			// bounds in stem positions.
			askel = checked(raakaData[1].mk - raakaData[0].mk);
		}
		int num2 = checked(raakaData.Count - 1);
		for (int i = 0; i <= num2; i = checked(i + 1))
		{
			int mk = raakaData[i].mk;
			if (mk > gAdaptiveSettings.adaptiveStartLength)
			{
				double vakio = 0.0;
				// The return value overwrites the intercept written through ref, so the logged
				// number is the slope.
				vakio = adaptiivinen_Slope(raakaData, checked(i - gAdaptiveSettings.slopeRange), checked(i + gAdaptiveSettings.slopeRange), ref vakio);
				logAdaptive(string.Format("[DEBUG] {0,4},  {1:0.000},{2,10}-{3,4}", mk, vakio, checked(mk - gAdaptiveSettings.slopeRange * askel), checked(mk + gAdaptiveSettings.slopeRange * askel)));
			}
		}
	}

	/// <summary>
	/// Copies HQCpohja.xlsx from polku to a workbook named after f, replacing any existing one. It
	/// fills worksheet rr + 1 with the data lines, the taulukko10 points, the log lengths and the
	/// control values, then saves and closes it and opens it if showExcel is set.
	/// </summary>
	private void makeExcel(string polku, FileInfo f, List<int> pituusT, int rr)
	{
		Application application = new Application();
		string xlsxTiedosto = polku + "\\" + Path.GetFileNameWithoutExtension(f.Name) + ".xlsx";
		application.ScreenUpdating = false;
		if (File.Exists(xlsxTiedosto))
		{
			File.Delete(xlsxTiedosto);
		}
		// File.Copy does not overwrite, so the old workbook is deleted first.
		File.Copy(polku + "\\HQCpohja.xlsx", xlsxTiedosto);
		Microsoft.Office.Interop.Excel.Workbook workbook = application.Workbooks.Open(xlsxTiedosto, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value);
		try
		{
			// Excel worksheet collections are numbered from 1, hence rr + 1.
			Microsoft.Office.Interop.Excel.Worksheet worksheet = (Microsoft.Office.Interop.Excel.Worksheet)workbook.Worksheets[checked(rr + 1)];
			worksheet.get_Range("A3:J500", Missing.Value).Clear();
			int num = checked(data.Count - 1);
			checked
			{
				for (int i = 0; i <= num; i++)
				{
					string[] kentat = data[i].Split(',');
					int num2 = checked(kentat.Count() - 1);
					for (int j = 0; j <= num2; j++)
					{
						// Data lines start at row 3 with one comma-separated field per column from
						// column A.
						worksheet.Cells[i + 3, j + 1] = kentat[j];
					}
				}
				worksheet.get_Range("S50:AK150", Missing.Value).Clear();
				int num3 = checked(taulukko10.Count - 1);
				for (int k = 0; k <= num3; k++)
				{
					// Each point goes into columns 19 to 22 (S to V) from row 50: stem position,
					// position in log, log number and value.
					string[] taulukko10Kentat = (Conversions.ToString(taulukko10[k].mkRunko) + "," + Conversions.ToString(taulukko10[k].mkPolkky) + "," + Conversions.ToString(taulukko10[k].Polkky) + "," + Conversions.ToString(taulukko10[k].lpm)).Split(',');
					int num4 = checked(taulukko10Kentat.Count() - 1);
					for (int l = 0; l <= num4; l++)
					{
						worksheet.Cells[k + 50, l + 19] = taulukko10Kentat[l];
					}
				}
				int num5 = checked(pituusT.Count - 1);
				for (int m = 0; m <= num5; m++)
				{
					worksheet.Cells[m + 50, 25] = pituusT[m];
					if (m > 0)
					{
						worksheet.Cells[m + 50, 26] = pituusT[m] - pituusT[m - 1];
					}
				}
				worksheet.Cells[48, 28] = "MK";
				worksheet.Cells[49, 29] = "Fixed";
				worksheet.Cells[49, 30] = "Fixed";
				worksheet.Cells[49, 31] = "Extra";
				worksheet.Cells[49, 32] = "Extra";
				worksheet.Cells[50, 29] = "M1";
				worksheet.Cells[50, 30] = "M3";
				worksheet.Cells[50, 31] = "M1";
				worksheet.Cells[50, 32] = "M3";
				// Columns 28 to 32 (AB to AF) get each Auditor point's position with the M1 and M3
				// values side by side, under Fixed when a standard point shares the position and
				// under Extra otherwise. The M1 value is taken at the same index from taulukko7.
				if (taulukko9.Count > 0)
				{
					int num6 = checked(taulukko9.Count - 1);
					for (int n = 0; n <= num6; n++)
					{
						bool vakioPiste = false;
						int num7 = checked(taulukko6.Count - 1);
						for (int o = 0; o <= num7; o++)
						{
							if (taulukko9[n].mk == taulukko6[o].mk)
							{
								vakioPiste = true;
								break;
							}
						}
						worksheet.Cells[50 + n + 1, 28] = taulukko9[n].mk;
						if (vakioPiste)
						{
							worksheet.Cells[50 + n + 1, 29] = taulukko7[n].lpm;
							worksheet.Cells[50 + n + 1, 30] = taulukko9[n].lpm;
						}
						else
						{
							worksheet.Cells[50 + n + 1, 31] = taulukko7[n].lpm;
							worksheet.Cells[50 + n + 1, 32] = taulukko9[n].lpm;
						}
					}
				}
			}
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			Interaction.MsgBox(ex.Message);
			ProjectData.ClearProjectError();
		}
		// Reached also after a writing error, which was only shown in a message box, so a partly
		// filled workbook is still saved.
		workbook.Save();
		workbook.Close(Type.Missing, Type.Missing, Type.Missing);
		application = null;
		workbook = null;
		if (gAdaptiveSettings.showExcel)
		{
			ProcessStartInfo startInfo = new ProcessStartInfo
			{
				FileName = "\"" + xlsxTiedosto + "\""
			};
			Process.Start(startInfo);
		}
	}

	/// <summary>
	/// Logs the name of the processed file followed by the first node of the settings XML as text;
	/// nothing is written unless logging is enabled.
	/// </summary>
	protected internal void adaptiveSettingsToLogFile(string filename, FileInfo f)
	{
		using (XmlReader reader = XmlReader.Create(filename))
		{
			reader.MoveToContent();
			XNode xNode = XNode.ReadFrom(reader);
			logAdaptive("HQC: " + f.FullName);
			logAdaptive("\r\n" + xNode.ToString());
		}
	}

	/// <summary>
	/// Logs a heading and one position/value line per entry; an empty list logs nothing at all.
	/// </summary>
	protected internal void debug_defMittakohdat(string otsikko, List<defMittakohdat> lista)
	{
		if (lista.Count <= 0)
		{
			return;
		}
		logAdaptive("[DEBUG]*************** " + otsikko + " ***************");
		logAdaptive($"[DEBUG]{"mk",4},{"lpm",4}");
		foreach (defMittakohdat item in lista)
		{
			logAdaptive($"[DEBUG]{item.mk,4},{item.lpm,4}");
		}
	}

	/// <summary>
	/// Formats the points in columns 10 wide, with rule and filter only when debug is true, and
	/// always sends the lines to the log. With a filename it also writes them to that file,
	/// creating or replacing it and leaving out the heading line that contains "***".
	/// </summary>
	protected internal void debug_defMittakohdat(string otsikko, List<defAdaptiivnen3> lista, string filename = "", bool debug = true)
	{
		List<string> list = new List<string>();
		list.Clear();
		if (lista.Count > 0)
		{
			list.Add("*************** " + otsikko + " ***************");
			if (debug)
			{
				list.Add($"{"mkRunko",10},{"mkPolkky",10},{"Polkky",10},{"lpm",10},{"tyyppi",10},{"rule",10},{"filter",10}");
			}
			else
			{
				list.Add($"{"mkRunko",10},{"mkPolkky",10},{"Polkky",10},{"lpm",10},{"tyyppi",10}");
			}
			foreach (defAdaptiivnen3 item in lista)
			{
				if (debug)
				{
					list.Add($"{item.mkRunko,10},{item.mkPolkky,10},{item.Polkky,10},{item.lpm,10},{item.mkTyyppi,10},{item.mkRule,10},{item.mkFilter,10}");
				}
				else
				{
					list.Add($"{item.mkRunko,10},{item.mkPolkky,10},{item.Polkky,10},{item.lpm,10},{item.mkTyyppi,10}");
				}
			}
		}
		// An empty list still creates the file when a name is given, and that file stays empty.
		if (Operators.CompareString(filename, "", TextCompare: false) != 0)
		{
			FileStream stream = new FileStream(filename, FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
			StreamWriter streamWriter = new StreamWriter(stream);
			foreach (string item2 in list)
			{
				if (!item2.Contains("***"))
				{
					streamWriter.WriteLine(item2);
				}
			}
			streamWriter.Close();
		}
		foreach (string item3 in list)
		{
			logAdaptive("[DEBUG]" + item3);
		}
	}

	/// <summary>
	/// Entry point for both modes. The settings are read before gLogFilePath is set, so the
	/// settings load itself is not logged; the settings file is then logged, and the mode chosen by
	/// caliperMeasurementType runs.
	/// </summary>
	protected internal void adaptiveMain(ref List<defHCL3_runko> r, List<defHCL3_polkky> p, XDocument doc, FileInfo f, string polku, ref List<defMittakohdat> diametertable, bool simulator)
	{
		// A missing settings file is created with defaults, whose measurement type is normal, so a
		// first run builds nothing.
		lueAdaptiivinenXML(polku + "\\adaptiivinen.xml");
		gLogFilePath = polku;
		adaptiveSettingsToLogFile(polku + "\\adaptiivinen.xml", f);
		if (gAdaptiveSettings.caliperMeasurementType == caliperMeasuremntTypes.adaptive)
		{
			muodostaAdaptiivinenMittakohtaTaulukko(ref r, p, doc, f, polku, ref diametertable, simulator);
		}
		if (gAdaptiveSettings.caliperMeasurementType == caliperMeasuremntTypes.cm10)
		{
			// Only stem index 0 is built in 10 cm mode, and its points are the taulukko10 that
			// addAdaptiveExtension falls back to.
			muodostaTasavalisetMittakohdat(ref r, p, 0, 10, ref diametertable, simulator);
		}
	}

	/// <summary>
	/// Fits the line only with at least two points; otherwise slope and intercept are 0, and a
	/// trend of 0 marks nothing in adaptive_filter1, which requires a trend above 0.
	/// </summary>
	protected internal void adaptive_filter1_laske(List<defMittakohdat> arvot, ref double s, ref double c)
	{
		if (arvot.Count > 1)
		{
			s = adaptiivinen_Slope(arvot, 0, checked(arvot.Count - 1), ref c);
		}
		else
		{
			s = 0.0;
			c = 0.0;
		}
	}

	/// <summary>
	/// Resets the Filter_3 mark on Rule 3 points to none; as called after adaptive_filter1, the
	/// later removal by filter never drops a point for Filter_3.
	/// </summary>
	protected internal void removeFilter3()
	{
		List<int> filter3Indeksit = new List<int>();
		filter3Indeksit.Clear();
		int num = checked(taulukko10.Count - 1);
		for (int i = 0; i <= num; i = checked(i + 1))
		{
			if (taulukko10[i].mkRule == rules.Rules_3 & taulukko10[i].mkFilter == filters.Filter_3)
			{
				filter3Indeksit.Add(i);
			}
		}
		int num2 = checked(filter3Indeksit.Count - 1);
		for (int i = 0; i <= num2; i = checked(i + 1))
		{
			int index = filter3Indeksit[i];
			defAdaptiivnen3 mittakohta = taulukko10[index];
			mittakohta.mkFilter = filters.none;
			taulukko10[index] = mittakohta;
		}
	}

	/// <summary>
	/// Fits one trend line per log through that log's Rule 1 and/or Rule 3 points (as
	/// filter1_rule_1 and filter1_rule_3 select), with position in the log as x. Every Rule 1, 2 or
	/// 3 point whose trend value lies above 0 but below its value reduced by filter1_limit
	/// thousandths is marked Filter_1. Needs taulukko10 sorted by stem position and not empty.
	/// </summary>
	protected internal void adaptive_filter1()
	{
		List<defMittakohdat> pisteet = new List<defMittakohdat>();
		List<double> kulmakertoimet = new List<double>();
		List<double> vakiot = new List<double>();
		List<int> suodatettavat = new List<int>();
		double s = 0.0;
		double c = 0.0;
		// The last entry's log number sets how many lines are fitted, so the table must be sorted
		// so that it holds the highest log number.
		int polkky = taulukko10[checked(taulukko10.Count - 1)].Polkky;
		kulmakertoimet.Clear();
		vakiot.Clear();
		suodatettavat.Clear();
		for (int i = 1; i <= polkky; i = checked(i + 1))
		{
			pisteet.Clear();
			foreach (defAdaptiivnen3 mittakohta in taulukko10)
			{
				if (mittakohta.Polkky == i & mittakohta.mkRule == rules.Rules_1 & gAdaptiveSettings.filter1_rule_1)
				{
					defMittakohdat piste = default(defMittakohdat);
					piste.mk = mittakohta.mkPolkky;
					piste.lpm = mittakohta.lpm;
					pisteet.Add(piste);
				}
				if (mittakohta.Polkky == i & mittakohta.mkRule == rules.Rules_3 & gAdaptiveSettings.filter1_rule_3)
				{
					defMittakohdat piste = default(defMittakohdat);
					piste.mk = mittakohta.mkPolkky;
					piste.lpm = mittakohta.lpm;
					pisteet.Add(piste);
				}
			}
			adaptive_filter1_laske(pisteet, ref s, ref c);
			kulmakertoimet.Add(s);
			vakiot.Add(c);
			logAdaptive("[DEBUG]TrendLine, Polkky=" + Conversions.ToString(i) + ", y=" + Conversions.ToString(Math.Round(s, 4)) + "x + " + Conversions.ToString(Math.Round(c, 2)));
		}
		int num5 = checked(taulukko10.Count - 1);
		for (int j = 0; j <= num5; j = checked(j + 1))
		{
			// Rule 2 points are tested against the line even though they do not take part in
			// fitting it.
			if (taulukko10[j].mkRule == rules.Rules_1 | taulukko10[j].mkRule == rules.Rules_2 | taulukko10[j].mkRule == rules.Rules_3)
			{
				int polkkyInd = checked(taulukko10[j].Polkky - 1);
				double trendi = kulmakertoimet[polkkyInd] * taulukko10[j].mkPolkky + vakiot[polkkyInd];
				// Example: filter1_limit 30 and value 300 give a limit of 300 * 0.97 = 291, so a
				// trend of 288 marks the point and 295 keeps it.
				double raja = taulukko10[j].lpm * (1.0 - gAdaptiveSettings.filter1_limit / 1000.0);
				string rivi = "polkky=" + Conversions.ToString(checked(polkkyInd + 1)) + ", mk=" + Conversions.ToString(taulukko10[j].mkPolkky) + ", kaava=" + Conversions.ToString(Math.Round(trendi, 2)) + ",lpm=" + Conversions.ToString(taulukko10[j].lpm) + ", raja=" + Conversions.ToString(Math.Round(raja, 2));
				if (trendi < raja & trendi > 0.0)
				{
					suodatettavat.Add(j);
					rivi += "=> poisto";
				}
				logAdaptive("[DEBUG]" + rivi);
			}
		}
		int num9 = checked(suodatettavat.Count - 1);
		// Marks are set after the scan; only the filter field changes, so the collected indices
		// stay valid.
		for (int j = 0; j <= num9; j = checked(j + 1))
		{
			int index = suodatettavat[j];
			defAdaptiivnen3 suodatettava = taulukko10[index];
			suodatettava.mkFilter = filters.Filter_1;
			taulukko10[index] = suodatettava;
		}
	}

	/// <summary>
	/// Builds the adaptive table for every stem in r, in a fixed order: rule candidates, standard
	/// points and control values, then the merge of extras, then the removal passes, then
	/// diametertable in blocks per log. Each pass reads taulukko10 as the one before left it, so
	/// reordering the passes changes which points survive.
	/// </summary>
	protected void muodostaAdaptiivinenMittakohtaTaulukko(ref List<defHCL3_runko> r, List<defHCL3_polkky> p, XDocument doc, FileInfo f, string polku, ref List<defMittakohdat> diametertable, bool simulator)
	{
		List<defMittakohdat> taulukko1 = new List<defMittakohdat>();
		List<defMittakohdat> taulukko2 = new List<defMittakohdat>();
		List<defMittakohdat> rule1Mittakohdat = new List<defMittakohdat>();
		List<defMittakohdat> rule3Mittakohdat = new List<defMittakohdat>();
		List<defMittakohdat> taulukko4 = new List<defMittakohdat>();
		List<defMittakohdat> taulukko5 = new List<defMittakohdat>();
		List<defMittakohdat> rule2Mittakohdat = new List<defMittakohdat>();
		List<defMittakohdat> adaptiivisetMittakohdat = new List<defMittakohdat>();
		List<int> polkynAlut = new List<int>();
		List<int> polkynTyviLpm = new List<int>();
		lantevanLib_StringAndNumberHandling stringAndNumberHandling = new lantevanLib_StringAndNumberHandling();
		runkojenMittakohdat.Clear();
		// diametertable is rebuilt for each stem, so after the loop it holds only the last stem's
		// result; the other stems are kept in runkojenMittakohdat.
		int num = checked(r.Count - 1);
		for (int i = 0; i <= num; i = checked(i + 1))
		{
			// This text is the key for the StemKey lookups in the document and for
			// runkojenMittakohdat.
			string numero = stringAndNumberHandling.charToStr_V001(r[i].sRunkoNro);
			taulukko1.Clear();
			taulukko2.Clear();
			rule1Mittakohdat.Clear();
			taulukko4.Clear();
			taulukko5.Clear();
			taulukko6.Clear();
			taulukko7.Clear();
			taulukko8.Clear();
			taulukko9.Clear();
			taulukko10.Clear();
			polkynAlut.Clear();
			polkynTyviLpm.Clear();
			data.Clear();
			rule2Mittakohdat.Clear();
			rule3Mittakohdat.Clear();
			adaptiivisetMittakohdat.Clear();
			logAdaptive("[DEBUG]StemNumber: " + numero);
			// The filtered table must be filled before the rules, and Rule 1 before Rule 3, which
			// reads the taulukko2 that Rule 1 builds.
			muodostaM_taulukot(doc, numero);
			muodosta10SuodatetutTaulukko(r, i);
			adaptiivinen_Rule_1(r, i, ref taulukko1, ref taulukko2, ref rule1Mittakohdat);
			adaptiivinen_Rule_3(r, i, ref taulukko1, ref taulukko2, ref rule3Mittakohdat, doc, numero);
			if (gAdaptiveSettings.rule_2_enabled)
			{
				adaptiivinen_Rule_2(ref rule2Mittakohdat, doc, numero);
			}
			if (gAdaptiveSettings.slopeRange > 0)
			{
				adaptiivinen_slopeLiukuva(doc, numero);
			}
			debug_defMittakohdat("TAULUKKO1", taulukko1);
			debug_defMittakohdat("TAULUKKO2", taulukko2);
			debug_defMittakohdat("RULE#1 mittakohdat", rule1Mittakohdat);
			debug_defMittakohdat("RULE#3 mittakohdat", rule3Mittakohdat);
			// Refilled with the stem's own rows so adaptive_getDiameter can read values for the
			// standard points below; it is overwritten with the result at the end.
			diametertable.Clear();
			int num2 = checked(r[i].LpmTaulukkoKoko - 1);
			for (int j = 0; j <= num2; j = checked(j + 1))
			{
				defMittakohdat item = default(defMittakohdat);
				item.lpm = r[i].wMotoTaulukkoLpm[j];
				item.mk = r[i].wMotoTaulukkoMk[j];
				diametertable.Add(item);
			}
			int edellistenPituus = 0;
			int polkky = 1;
			int edellinenRunko = -1;
			string polkkyLista = "";
			// polkynAlut collects the stem positions where logs start: 0, then each cumulative end,
			// closed with 9999. Example: logs of 430 and 500 give 0, 430, 930, 9999.
			polkynAlut.Add(0);
			int num6 = checked(p.Count - 1);
			for (int j = 0; j <= num6; j = checked(j + 1))
			{
				// Log numbering works as in the 10 cm mode and likewise assumes a stem's logs are
				// next to each other in p.
				if (r[i].RunkoInd == p[j].RunkoInd)
				{
					int pituus_cm = p[j].wMotoPituus_cm;
					int mkPolkky = 0;
					int mkKpl = adaptive_getMkKpl(pituus_cm);
					int lapimitta = 0;
					edellinenRunko = p[j].RunkoInd;
					polkkyLista = string.Concat(polkkyLista, "Pölkky, ", stringAndNumberHandling.charToStr_V001(p[j].sPtl), ", ", Conversions.ToString(pituus_cm), "\r\n");
					for (int k = 0; k <= mkKpl; k = checked(k + 1))
					{
						if (k < mkKpl)
						{
							mkPolkky = adaptive_laskeMittausKohta(k, 100, p[j].iTyvi, "0", polkky);
							lapimitta = adaptive_getDiameter(checked(mkPolkky + edellistenPituus), diametertable);
						}
						else
						{
							mkPolkky = adaptive_getViimMK(pituus_cm);
							lapimitta = adaptive_getDiameter(checked(mkPolkky + edellistenPituus), diametertable);
						}
						defMittakohdat item2 = default(defMittakohdat);
						item2.mk = mkPolkky;
						item2.lpm = lapimitta;
						// The same point is kept three ways: position in the log (taulukko4),
						// position on the stem (taulukko5), and stem position with log number
						// (taulukko6).
						taulukko4.Add(item2);
						defMittakohdat item3 = default(defMittakohdat);
						item3.mk = checked(mkPolkky + edellistenPituus);
						item3.lpm = lapimitta;
						taulukko5.Add(item3);
						defMittakohdat item4 = default(defMittakohdat);
						item4.mk = checked(mkPolkky + edellistenPituus);
						item4.lpm = polkky;
						taulukko6.Add(item4);
						// Keeps the value of each log's first point.
						if (k == 0)
						{
							polkynTyviLpm.Add(lapimitta);
						}
						defAdaptiivnen3 item5 = default(defAdaptiivnen3);
						item5.mkRunko = item3.mk;
						item5.mkPolkky = item2.mk;
						item5.Polkky = polkky;
						item5.lpm = item2.lpm;
						item5.mkTyyppi = eMkTyypit.Standard;
						item5.mkRule = rules.standard;
						taulukko10.Add(item5);
					}
					// Machine control points of this log go to stem positions in taulukko7.
					// Operator and Auditor entries are taken at the same list index l and used
					// only when their mkInd equals the Machine entry's; otherwise a 0/0 row is
					// added.
					int num14 = checked(M1A.Count - 1);
					for (int l = 0; l <= num14; l = checked(l + 1))
					{
						if (M1A[l].rInd != p[j].RunkoInd || M1A[l].pInd != polkky)
						{
							continue;
						}
						try
						{
							int mkInd = M1A[l].mkInd;
							defMittakohdat item6 = default(defMittakohdat);
							item6.mk = checked(M1A[l].Mk + edellistenPituus);
							item6.lpm = M1A[l].Lpm;
							taulukko7.Add(item6);
							if (M2A.Count > 0)
							{
								// M2A can be shorter than M1A; an index past its end throws, and
								// the catch below clears that error and goes on with the next
								// entry.
								if (mkInd == M2A[l].mkInd)
								{
									defMittakohdat item7 = default(defMittakohdat);
									item7.mk = checked(M2A[l].Mk + edellistenPituus);
									item7.lpm = M2A[l].Lpm;
									taulukko8.Add(item7);
								}
								else
								{
									defMittakohdat item8 = default(defMittakohdat);
									item8.mk = 0;
									item8.lpm = 0;
									taulukko8.Add(item8);
								}
							}
							if (M3A.Count <= 0)
							{
								continue;
							}
							if (mkInd == M3A[l].mkInd)
							{
								defMittakohdat item9 = default(defMittakohdat);
								item9.mk = checked(M3A[l].Mk + edellistenPituus);
								item9.lpm = M3A[l].Lpm;
								taulukko9.Add(item9);
							}
							else
							{
								defMittakohdat item10 = default(defMittakohdat);
								item10.mk = 0;
								item10.lpm = 0;
								taulukko9.Add(item10);
							}
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							ProjectData.ClearProjectError();
						}
					}
					edellistenPituus = checked(edellistenPituus + pituus_cm);
					// Running end of this log, which is also where the next log starts.
					polkynAlut.Add(edellistenPituus);
				}
				if (edellinenRunko == p[j].RunkoInd)
				{
					polkky = checked(polkky + 1);
				}
				if (edellinenRunko != p[j].RunkoInd)
				{
					polkky = 1;
				}
			}
			polkynAlut.Add(9999);
			debug_defMittakohdat("TAULUKKO4", taulukko4);
			debug_defMittakohdat("TAULUKKO5", taulukko5);
			debug_defMittakohdat("TAULUKKO6", taulukko6);
			debug_defMittakohdat("TAULUKKO10", taulukko10);
			debug_defMittakohdat("TAULUKKO7 M1 ", taulukko7);
			debug_defMittakohdat("TAULUKKO8 M2", taulukko8);
			debug_defMittakohdat("TAULUKKO9 M3", taulukko9);
			// Points from all three rules are merged and sorted by stem position, so a position
			// chosen by two rules appears twice in a row.
			adaptiivisetMittakohdat.AddRange(rule1Mittakohdat);
			adaptiivisetMittakohdat.AddRange(rule2Mittakohdat);
			adaptiivisetMittakohdat.AddRange(rule3Mittakohdat);
			adaptiivisetMittakohdat.Sort((defMittakohdat x, defMittakohdat y) => x.mk.CompareTo(y.mk));
			logAdaptive("[DEBUG]********* Adaptiivet mittakohdat ***********");
			logAdaptive($"[DEBUG]{"mk",-4},{"lpm",-4},{"rule",-4}");
			int num15 = checked(adaptiivisetMittakohdat.Count - 1);
			for (int j = 0; j <= num15; j = checked(j + 1))
			{
				// The rule number is printed as the enum value plus one, so Rules_1 prints 2 and
				// Rules_3 prints 4.
				logAdaptive($"[DEBUG]{adaptiivisetMittakohdat[j].mk,4},{adaptiivisetMittakohdat[j].lpm,4},{Conversions.ToString(checked((int)adaptiivisetMittakohdat[j].rule + 1)),4}");
			}
			// Everything up to this index is a standard point; extras are appended after it, so
			// the duplicate check below scans only extras added in this loop.
			int viimeinenVakio = checked(taulukko10.Count - 1);
			int adaptiveStartLength = gAdaptiveSettings.adaptiveStartLength;
			int num17 = checked(adaptiivisetMittakohdat.Count - 1);
			for (int j = 0; j <= num17; j = checked(j + 1))
			{
				int mk = adaptiivisetMittakohdat[j].mk;
				bool loytyi = false;
				// With the default start length 170, a rule point at 170 is skipped and one at 180
				// is kept.
				if (mk <= adaptiveStartLength)
				{
					continue;
				}
				if (!gAdaptiveSettings.allowDublicate)
				{
					int ensimmainenLisa = checked(viimeinenVakio + 1);
					int num19 = checked(taulukko10.Count - 1);
					for (int k = ensimmainenLisa; k <= num19; k = checked(k + 1))
					{
						if (taulukko10[k].mkRunko == mk)
						{
							loytyi = true;
						}
					}
				}
				if (!loytyi)
				{
					defAdaptiivnen3 item11 = default(defAdaptiivnen3);
					item11.mkRunko = mk;
					item11.mkPolkky = 0;
					// The last log start below mk decides the log. Example with starts 0, 430,
					// 930, 9999: mk 430 goes to log 1, and mk 440 to log 2; a position past the
					// stem end gets a log number one past the last log.
					int num20 = checked(polkynAlut.Count - 1);
					for (int k = 0; k <= num20; k = checked(k + 1))
					{
						if (mk > polkynAlut[k])
						{
							item11.Polkky = checked(k + 1);
						}
					}
					item11.lpm = adaptiivisetMittakohdat[j].lpm;
					item11.mkRule = adaptiivisetMittakohdat[j].rule;
					item11.mkTyyppi = eMkTyypit.Extra;
					item11.mkFilter = adaptiivisetMittakohdat[j].filter;
					taulukko10.Add(item11);
				}
			}
			// List.Sort is not stable, so entries at equal positions may change their relative
			// order.
			taulukko10.Sort((defAdaptiivnen3 x, defAdaptiivnen3 y) => x.mkRunko.CompareTo(y.mkRunko));
			int num21 = checked(taulukko10.Count - 1);
			for (int j = 0; j <= num21; j = checked(j + 1))
			{
				// Extras were added with position 0 in the log; it is now mkRunko minus the start
				// of their log. Example: 440 in log 2 with start 430 gives 10.
				if (taulukko10[j].mkPolkky == 0)
				{
					defAdaptiivnen3 value = taulukko10[j];
					value.mkPolkky = checked(taulukko10[j].mkRunko - polkynAlut[taulukko10[j].Polkky - 1]);
					taulukko10[j] = value;
				}
			}
			// The trend filter runs before removeFilter3, so only Filter_1 marks remain for the
			// removal pass below.
			if (gAdaptiveSettings.filter1_enabled)
			{
				adaptive_filter1();
			}
			removeFilter3();
			debug_defMittakohdat("TAULUKKO10-2", taulukko10);
			List<int> kielletyt = new List<int>();
			kielletyt.Clear();
			int num22 = checked(taulukko10.Count - 1);
			// Example with logForbittenZone 20: an extra 10 into log 2 is removed, while standard
			// points are kept wherever they lie.
			for (int j = 0; j <= num22; j = checked(j + 1))
			{
				if (taulukko10[j].mkTyyppi != eMkTyypit.Standard & taulukko10[j].mkPolkky < gAdaptiveSettings.logForbittenZone)
				{
					kielletyt.Add(j);
				}
			}
			checked
			{
				// Removal goes from the highest collected index down so earlier indices are not
				// shifted.
				for (int j = kielletyt.Count - 1; j >= 0; j += -1)
				{
					taulukko10.RemoveAt(kielletyt[j]);
				}
				debug_defMittakohdat("TAULUKKO10-3", taulukko10);
				List<int> duplikaatit = new List<int>();
				duplikaatit.Clear();
				int num23 = checked(taulukko10.Count - 1);
				// Any non-standard point at the same stem position as a standard point is
				// collected once and removed, so the standard point wins.
				for (int j = 0; j <= num23; j = checked(j + 1))
				{
					if (taulukko10[j].mkRule != rules.standard)
					{
						continue;
					}
					int num24 = checked(taulukko10.Count - 1);
					for (int l = 0; l <= num24; l = checked(l + 1))
					{
						if (taulukko10[l].mkRule != rules.standard && taulukko10[j].mkRunko == taulukko10[l].mkRunko)
						{
							bool uusi = true;
							if (duplikaatit.IndexOf(l) >= 0)
							{
								uusi = false;
							}
							if (uusi)
							{
								duplikaatit.Add(l);
							}
						}
					}
				}
				for (int j = duplikaatit.Count - 1; j >= 0; j += -1)
				{
					taulukko10.RemoveAt(duplikaatit[j]);
				}
				debug_defMittakohdat("TAULUKKO10-3.1, duplikaatti extrat poistettu", taulukko10);
				List<int> turvaalueella = new List<int>();
				// Each standard point looks only at its direct neighbours in sorted order; a
				// non-standard neighbour within the safe zone is removed. Example with zone 15 and
				// a standard point at 250: an extra at 240 is removed, but one at 230 behind that
				// extra is not checked.
				int standardPointSafeZone = gAdaptiveSettings.standardPointSafeZone;
				turvaalueella.Clear();
				int num25 = checked(taulukko10.Count - 1);
				for (int k = 0; k <= num25; k = checked(k + 1))
				{
					Console.WriteLine("mk={2}, i={0}, tyyppi={1}", k, taulukko10[k].mkTyyppi, taulukko10[k].mkRunko);
					if (taulukko10[k].mkTyyppi != eMkTyypit.Standard)
					{
						continue;
					}
					int suunta = 0;
					int naapuri;
					do
					{
						naapuri = ((suunta == 0) ? checked(k - 1) : checked(k + 1));
						if (naapuri >= 0 & naapuri < taulukko10.Count)
						{
							Console.Write("\t- mk={1}, j={0}, raja={2}, ", naapuri, taulukko10[naapuri].mkRunko, standardPointSafeZone);
							Console.Write(", tyyppi={0}", taulukko10[naapuri].mkTyyppi);
							if (taulukko10[naapuri].mkTyyppi != eMkTyypit.Standard)
							{
								Console.Write(", {1}, {0}-{2}", taulukko10[k].mkRunko - standardPointSafeZone, taulukko10[naapuri].mkRunko, taulukko10[k].mkRunko + standardPointSafeZone);
								if (taulukko10[k].mkRunko - standardPointSafeZone <= taulukko10[naapuri].mkRunko & taulukko10[k].mkRunko + standardPointSafeZone >= taulukko10[naapuri].mkRunko)
								{
									Console.Write(" => POISTO, runkomk=" + Conversions.ToString(taulukko10[naapuri].mkRunko));
									turvaalueella.Add(taulukko10[naapuri].mkRunko);
								}
							}
						}
						Console.WriteLine();
						suunta = checked(suunta + 1);
					}
					while (suunta <= 1);
				}
				for (int k = turvaalueella.Count - 1; k >= 0; k += -1)
				{
					int poistettava = turvaalueella[k];
					// Removes every entry at that stem position; after the shared-position pass no
					// standard point shares a position with a non-standard one.
					taulukko10.RemoveAll((defAdaptiivnen3 o) => o.mkRunko == poistettava);
				}
				debug_defMittakohdat("TAULUKKO10-3.2, vakio mittapisteen turvaalue tehty", taulukko10);
				// Runs unless simulator and extraAttributes are both set. It removes points with
				// any filter mark, then later entries that share a stem position with an earlier
				// non-standard point. The result is written to a file without rule and filter
				// columns.
				if (!simulator | !gAdaptiveSettings.extraAttributes)
				{
					List<int> poistettavat = new List<int>();
					poistettavat.Clear();
					int num28 = checked(taulukko10.Count - 1);
					for (int j = 0; j <= num28; j = checked(j + 1))
					{
						if (taulukko10[j].mkFilter != filters.none)
						{
							poistettavat.Add(j);
						}
					}
					for (int j = poistettavat.Count - 1; j >= 0; j += -1)
					{
						taulukko10.RemoveAt(poistettavat[j]);
					}
					poistettavat.Clear();
					int num29 = checked(taulukko10.Count - 1);
					// Keeps the first entry at a position when that entry is non-standard and
					// drops the ones after it.
					for (int j = 0; j <= num29; j = checked(j + 1))
					{
						int seuraava = checked(j + 1);
						int num31 = checked(taulukko10.Count - 1);
						for (int l = seuraava; l <= num31; l = checked(l + 1))
						{
							if (taulukko10[j].mkRule != rules.standard && taulukko10[j].mkRunko == taulukko10[l].mkRunko)
							{
								bool uusi = true;
								if (poistettavat.IndexOf(l) >= 0)
								{
									uusi = false;
								}
								if (uusi)
								{
									poistettavat.Add(l);
								}
							}
						}
					}
					for (int j = poistettavat.Count - 1; j >= 0; j += -1)
					{
						taulukko10.RemoveAt(poistettavat[j]);
					}
					// PadLeft makes stem "3" into file name part "03".
					debug_defMittakohdat("TAULUKKO10-4, saksille siirretaan", taulukko10, polku + "\\kaikki_mittakohdat_runko_" + numero.ToString().PadLeft(2, '0') + ".txt", debug: false);
				}
				// In simulator mode a copy without marked points is only logged, and taulukko10
				// keeps the marked points for the extension.
				if (simulator)
				{
					List<int> suodatetut = new List<int>();
					List<defAdaptiivnen3> simuTaulukko = new List<defAdaptiivnen3>();
					simuTaulukko.Clear();
					int num32 = checked(taulukko10.Count - 1);
					for (int j = 0; j <= num32; j = checked(j + 1))
					{
						defAdaptiivnen3 item12 = taulukko10[j];
						simuTaulukko.Add(item12);
					}
					suodatetut.Clear();
					int num33 = checked(simuTaulukko.Count - 1);
					for (int j = 0; j <= num33; j = checked(j + 1))
					{
						if (simuTaulukko[j].mkFilter != filters.none)
						{
							suodatetut.Add(j);
						}
					}
					for (int j = suodatetut.Count - 1; j >= 0; j += -1)
					{
						simuTaulukko.RemoveAt(suodatetut[j]);
					}
					debug_defMittakohdat("tmpTaulukko-4 Simu, saksille siirretaan", simuTaulukko);
				}
				// Same block layout as the 10 cm mode: -1, positions of log 1, -2, positions of
				// log 2, and so on, closed by 9999, with value 0 on every marker.
				List<int> mkSarake = new List<int>();
				List<int> lpmSarake = new List<int>();
				int nykyinenPolkky = 1;
				mkSarake.Add(-1);
				lpmSarake.Add(0);
				int num35 = checked(taulukko10.Count - 1);
				for (int j = 0; j <= num35; j = checked(j + 1))
				{
					if (taulukko10[j].Polkky == nykyinenPolkky)
					{
						mkSarake.Add(taulukko10[j].mkPolkky);
						lpmSarake.Add(taulukko10[j].lpm);
					}
					else
					{
						mkSarake.Add(taulukko10[j].Polkky * -1);
						lpmSarake.Add(0);
						nykyinenPolkky = taulukko10[j].Polkky;
						mkSarake.Add(taulukko10[j].mkPolkky);
						lpmSarake.Add(taulukko10[j].lpm);
					}
				}
				mkSarake.Add(9999);
				lpmSarake.Add(0);
				diametertable.Clear();
				int num36 = checked(mkSarake.Count - 1);
				for (int j = 0; j <= num36; j = checked(j + 1))
				{
					defMittakohdat item13 = default(defMittakohdat);
					item13.mk = mkSarake[j];
					item13.lpm = lpmSarake[j];
					diametertable.Add(item13);
				}
			}
			// Kept by stem key for addAdaptiveExtension, since taulukko10 is rebuilt for each stem.
			runkojenMittakohdat[numero] = new List<defAdaptiivnen3>(taulukko10);
		}
	}

	/// <summary>
	/// Writes nothing unless logFile is set and gLogFilePath is an existing directory; an
	/// exception's message is appended to the text.
	/// </summary>
	protected internal void logAdaptive(string msg, bool timeStamp = true, Exception ex = null)
	{
		if (!gAdaptiveSettings.logFile || !Directory.Exists(gLogFilePath))
		{
			return;
		}
		masserlib_logfiles masserlib_logfiles = new masserlib_logfiles("adaptive.log", 2500);
		if (ex != null)
		{
			msg = msg + " Exception: " + ex.Message;
		}
		masserlib_logfiles.WriteLogFile_V001(gLogFilePath, msg);
	}

	/// <summary>
	/// Defaults: measurement type normal, all three rules off, start length 170, raw step 10, Rule
	/// 2 range 30 and filter limit 30.
	/// </summary>
	private void initAdaptiivinenData()
	{
		gAdaptiveSettings.version = "";
		gAdaptiveSettings.enabled = true;
		gAdaptiveSettings.logFile = true;
		gAdaptiveSettings.makeExcel = false;
		gAdaptiveSettings.showExcel = false;
		gAdaptiveSettings.caliperMeasurementType = caliperMeasuremntTypes.normal;
		gAdaptiveSettings.adaptiveStartLength = 170;
		gAdaptiveSettings.rawDataStep = 10;
		gAdaptiveSettings.rule_1_enabled = false;
		gAdaptiveSettings.rule_2_enabled = false;
		gAdaptiveSettings.rule_3_enabled = false;
		gAdaptiveSettings.rule_2_range = 30;
		gAdaptiveSettings.rule_2_continueRange = 0;
		gAdaptiveSettings.rule_2_MinDiamDifference = 0;
		gAdaptiveSettings.slopeRange = 0;
		gAdaptiveSettings.standardPointSafeZone = 0;
		gAdaptiveSettings.allowDublicate = false;
		gAdaptiveSettings.filter1_enabled = false;
		gAdaptiveSettings.filter1_limit = 30;
		gAdaptiveSettings.filter1_activation = 200;
		gAdaptiveSettings.filter1_rule_1 = true;
		gAdaptiveSettings.filter1_rule_3 = false;
		gAdaptiveSettings.extraAttributes = false;
		gAdaptiveSettings.logForbittenZone = 0;
		gAdaptiveSettings.info = "";
	}

	/// <summary>
	/// Stamps the current version into the settings before saving; FileMode.Create replaces an
	/// existing file.
	/// </summary>
	public void tallennaAdaptiivnenXML(string filename)
	{
		gAdaptiveSettings.version = VERSIO;
		FileStream stream = new FileStream(filename, FileMode.Create);
		new XmlSerializer(typeof(defAdaptiivinenSettings)).Serialize(stream, gAdaptiveSettings);
		stream.Close();
	}

	/// <summary>
	/// A missing file, or empty set to true, resets the settings to defaults and writes them out,
	/// so the file exists after the first call. A file that fails to deserialize throws and leaves
	/// the settings unchanged.
	/// </summary>
	public void lueAdaptiivinenXML(string filename, bool empty = false)
	{
		if (!File.Exists(filename) | empty)
		{
			initAdaptiivinenData();
			tallennaAdaptiivnenXML(filename);
			return;
		}
		XmlSerializer xmlSerializer = new XmlSerializer(gAdaptiveSettings.GetType());
		// Closed also when the file can't be read.
		using FileStream stream = new FileStream(filename, FileMode.Open);
		object obj = xmlSerializer.Deserialize(stream);
		// A null result gives all-zero settings, so type normal and every rule off.
		gAdaptiveSettings = ((obj == null) ? default(defAdaptiivinenSettings) : ((defAdaptiivinenSettings)obj));
		stream.Close();
	}

	/// <summary>
	/// Adds one Lantevan/Adaptive element per control stem under Machine/Extension, with the chosen
	/// points of each log. Any existing Lantevan extension is removed first so that a rerun does
	/// not add them twice.
	/// </summary>
	protected internal void addAdaptiveExtension(ref XDocument doc, bool simulator)
	{
		// Builds one template tree of Lantevan, Adaptive, Stem, Log and DiameterValue; the copies
		// below are cloned for every new element. Each clone therefore starts with a template
		// child (a Log in a Stem, a DiameterValue in a Log) that is removed later.
		XElement malli = new XElement(XName.Get("Lantevan", "http://www.lantevan.example"));
		malli.Add(new XAttribute(XName.Get("xmlns", ""), "http://www.lantevan.example"));
		XElement adaptiveMalli = new XElement(XName.Get("Adaptive", "http://www.lantevan.example"));
		XElement stemMalli = new XElement(XName.Get("Stem", "http://www.lantevan.example"));
		XElement stemKey = new XElement(XName.Get("StemKey", "http://www.lantevan.example"));
		stemKey.Add("");
		stemMalli.Add(stemKey);
		XElement stemNumber = new XElement(XName.Get("StemNumber", "http://www.lantevan.example"));
		stemNumber.Add("");
		stemMalli.Add(stemNumber);
		XElement logMalli = new XElement(XName.Get("Log", "http://www.lantevan.example"));
		XElement logKey = new XElement(XName.Get("LogKey", "http://www.lantevan.example"));
		logKey.Add("");
		logMalli.Add(logKey);
		XElement logLength = new XElement(XName.Get("LogLength", "http://www.lantevan.example"));
		logLength.Add("");
		logMalli.Add(logLength);
		XElement diameterMalli = new XElement(XName.Get("DiameterValue", "http://www.lantevan.example"));
		diameterMalli.Add(new XAttribute(XName.Get("DiameterPosition", ""), ""));
		diameterMalli.Add(new XAttribute(XName.Get("StemPosition", ""), ""));
		diameterMalli.Add(new XAttribute(XName.Get("diameterMeasurementCategory", ""), ""));
		diameterMalli.Add(new XAttribute(XName.Get("diameterType", ""), ""));
		diameterMalli.Add(new XAttribute(XName.Get("rule", ""), ""));
		diameterMalli.Add(new XAttribute(XName.Get("filter", ""), ""));
		XElement diameter = new XElement(XName.Get("Diameter", "http://www.lantevan.example"));
		diameter.Add("");
		diameterMalli.Add(diameter);
		logMalli.Add(diameterMalli);
		stemMalli.Add(logMalli);
		adaptiveMalli.Add(stemMalli);
		malli.Add(adaptiveMalli);
		XNamespace xNamespace = XNamespace.Get("http://www.lantevan.example");
		XElement stemPohja = new XElement(malli.Descendants(XName.Get("Stem", "http://www.lantevan.example")).ElementAtOrDefault(0));
		XElement logPohja = new XElement(malli.Descendants(XName.Get("Log", "http://www.lantevan.example")).ElementAtOrDefault(0));
		XElement diameterPohja = new XElement(malli.Descendants(XName.Get("DiameterValue", "http://www.lantevan.example")).ElementAtOrDefault(0));
		checked
		{
			try
			{
				// Removing earlier Lantevan elements first makes a second run replace them instead
				// of adding to them.
				if (doc.Descendants(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("Extension", "urn:skogforsk:stanford2010")).Elements(XName.Get("Lantevan", "http://www.lantevan.example"))
					.Count() > 0)
				{
					doc.Descendants(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("Extension", "urn:skogforsk:stanford2010")).Elements(XName.Get("Lantevan", "http://www.lantevan.example"))
						.Remove();
				}
				// Stems come from ControlValues in document order, and each one gets its own
				// Lantevan element.
				IEnumerable<XElement> rungot = from stems in doc.Descendants(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("Stem", "urn:skogforsk:stanford2010"))
					select stems;
				foreach (XElement stemXml in rungot)
				{
					XElement stem = new XElement(stemPohja);
					InternalXmlHelper.set_Value(stem.Elements(XName.Get("StemKey", "http://www.lantevan.example")), InternalXmlHelper.get_Value(stemXml.Elements(XName.Get("StemKey", "urn:skogforsk:stanford2010"))));
					InternalXmlHelper.set_Value(stem.Elements(XName.Get("StemNumber", "http://www.lantevan.example")), InternalXmlHelper.get_Value(stemXml.Elements(XName.Get("StemNumber", "urn:skogforsk:stanford2010"))));
					IEnumerable<XElement> polkyt = from logs in stemXml.Elements(XName.Get("SingleTreeProcessedStem", "urn:skogforsk:stanford2010")).Elements(XName.Get("Log", "urn:skogforsk:stanford2010"))
						select logs;
					// Counts logs from 1 in document order to match the Polkky number of the
					// points.
					int polkky = 1;
					// A stem that the adaptive mode did not process, as in the 10 cm mode, gets
					// taulukko10.
					if (!runkojenMittakohdat.TryGetValue(InternalXmlHelper.get_Value(stemXml.Elements(XName.Get("StemKey", "urn:skogforsk:stanford2010"))), out List<defAdaptiivnen3> mittakohdat))
					{
						mittakohdat = taulukko10;
					}
					foreach (XElement logXml in polkyt)
					{
						XElement log = new XElement(logPohja);
						bool ensimmainen = true;
						InternalXmlHelper.set_Value(log.Elements(XName.Get("LogKey", "http://www.lantevan.example")), InternalXmlHelper.get_Value(logXml.Elements(XName.Get("LogKey", "urn:skogforsk:stanford2010"))));
						IEnumerable<XElement> koneMittaukset = from LogMeasurements in logXml.Elements(XName.Get("LogMeasurement", "urn:skogforsk:stanford2010"))
							where Operators.CompareString(InternalXmlHelper.get_AttributeValue(LogMeasurements, XName.Get("logMeasurementCategory", "")), "Machine", TextCompare: false) == 0
							select LogMeasurements;
						// Points are added once for each Machine measurement of the log; a log
						// without one keeps only the empty template DiameterValue.
						foreach (XElement mittaus in koneMittaukset)
						{
							InternalXmlHelper.set_Value(log.Elements(XName.Get("LogLength", "http://www.lantevan.example")), InternalXmlHelper.get_Value(mittaus.Elements(XName.Get("LogLength", "urn:skogforsk:stanford2010"))));
							foreach (defAdaptiivnen3 mittakohta in mittakohdat)
							{
								if (mittakohta.Polkky == polkky)
								{
									XElement diameterValue = new XElement(diameterPohja);
									InternalXmlHelper.set_AttributeValue(diameterValue, XName.Get("DiameterPosition", ""), Conversions.ToString(mittakohta.mkPolkky));
									InternalXmlHelper.set_AttributeValue(diameterValue, XName.Get("StemPosition", ""), Conversions.ToString(mittakohta.mkRunko));
									InternalXmlHelper.set_AttributeValue(diameterValue, XName.Get("diameterMeasurementCategory", ""), "Average");
									InternalXmlHelper.set_AttributeValue(diameterValue, XName.Get("diameterType", ""), mittakohta.mkTyyppi.ToString());
									InternalXmlHelper.set_AttributeValue(diameterValue, XName.Get("rule", ""), mittakohta.mkRule.ToString());
									InternalXmlHelper.set_AttributeValue(diameterValue, XName.Get("filter", ""), mittakohta.mkFilter.ToString());
									diameterValue.Value = Conversions.ToString(mittakohta.lpm);
									// Outside simulator mode the rule and filter attributes are
									// removed from each point.
									if (!simulator)
									{
										string[] poistettavat = new string[2] { "rule", "filter" };
										foreach (string name in poistettavat)
										{
											diameterValue.Attribute(name).Remove();
										}
									}
									log.Add(diameterValue);
								}
							}
							// The template's empty DiameterValue is the first child, because the
							// log was cloned from the template and points are appended after it.
							if (ensimmainen)
							{
								ensimmainen = false;
								log.Elements(XName.Get("DiameterValue", "http://www.lantevan.example")).ElementAtOrDefault(0).Remove();
							}
						}
						// New logs go after the last existing Log so the log order follows the
						// document.
						if (stem.Elements(XName.Get("Log", "http://www.lantevan.example")).Count() == 0)
						{
							stem.Add(log);
						}
						else
						{
							stem.Descendants(XName.Get("Log", "http://www.lantevan.example")).LastOrDefault().AddAfterSelf(log);
						}
						// Once the first real log is in place, the template Log at the front of
						// the stem is removed; a stem with no logs keeps it.
						if (polkky == 1)
						{
							stem.Descendants(XName.Get("Log", "http://www.lantevan.example")).ElementAtOrDefault(0).Remove();
						}
						polkky++;
					}
					// Single throws unless exactly one Machine/Extension exists; the catch logs
					// the error, and the stems added before it stay in the document.
					doc.Descendants(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("Extension", "urn:skogforsk:stanford2010")).Single()
						.Add(new XElement(xNamespace + "Lantevan", new XAttribute("xmlns", xNamespace.NamespaceName), new XElement(xNamespace + "Adaptive", new XAttribute("version", VERSIO), stem)));
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				logAdaptive("Error making lantevan-extension, " + ex.Message);
				ProjectData.ClearProjectError();
			}
		}
	}
}
