/*
 * Merges and names StanForD 2010 HarvestingQualityControl XML files, and reads stem keys, log
 * measurement categories and butt-end extrapolation parameters from them. When a folder holds
 * several files, mergeHQC_V001 picks as the base the file with the largest numeric StemKey. It
 * copies in the species groups, products, objects and stems that the base lacks from every other
 * file whose header matches, then saves the result under a name recovered from the base file's
 * name. muodostaHQCTiedostonnimi builds those names from the stem keys, a timestamp, the category
 * flags and the original name; checkFileName first escapes "_" and "#" in that name, so the merge
 * can take the text after the first underscore as the output name. The class keeps no state; each
 * method loads the files it is given.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using System.Globalization;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Hcl;
using Microsoft.VisualBasic.CompilerServices;
using Lantevan.My;

namespace Lantevan
{
    /// <summary>
    /// Has no fields, so one instance can serve any number of calls; every result depends only on
    /// the arguments and the files they name.
    /// </summary>
    class lantevanLib_HqcHandling
    {
        public lantevanLib_HqcHandling() { }
        /// <summary>
        /// Strings.InStr is 1-based and returns 0 when the text is absent, comparing
        /// case-sensitively by default, so only files whose directory path contains "fromCaliper"
        /// exactly are deleted.
        /// </summary>
        private void poistaMergeHqc(FileInfo tiedosto) { if( Strings.InStr(tiedosto.DirectoryName, "fromCaliper") > 0 ) { File.Delete(tiedosto.FullName); } }
        /// <summary>
        /// Returns the path of the merged file, or "" when no file in hqcPath matches the search
        /// pattern paate. virheStr is reset, then collects a message for each file whose header
        /// differs from the base. Files are matched through their numeric StemKeys, and the base
        /// document is saved after each file merged into it.
        /// </summary>
        protected internal string mergeHQC_V001(string hqcPath, ref string virheStr, string paate)
        {
            var hqcFiles = new List<hqcMerge>();
            var hqcTiedosto = "";
            long x = 0;
            string merge = "";
            string koord = "";
            // Starts at 2 and keeps the last numeric version read from a merged file; it decides
            // whether species groups are looked for under ControlValues or directly under Machine.
            double version = 2;
            string DecSep = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            List<defYhdistelmaKtr> mergeTestiStemKey =new List<defYhdistelmaKtr>();
            virheStr = "";
            //  Käydään läpi kaikki hqc tiedostot ja 
            //  luetaan ja laitetaan tiedostossa olevat StemKeyt listaan
            string[] merges = Directory.GetFiles(hqcPath, paate);
            // paate is a Directory.GetFiles search pattern, so the merged set is every matching
            // file directly in hqcPath, in whatever order the file system returns them.
            hqcFiles.Clear(); mergeTestiStemKey.Clear();
            // With one file nothing is merged; it is only renamed. A name like
            // "3#4#<timestamp>_a[b.100hqc" becomes "3#4#<timestamp>_a[b.hqc", and the part after
            // the first underscore, "a[b.hqc", is the new name inside hqcPath.
            if(merges.Count()==1)
            {
                // Yksi tiedosto, ei tarvitse ns mergetä mitään
                hqcTiedosto = Path.GetFileNameWithoutExtension(merges[0]) + ".hqc";
                var Name = hqcTiedosto.Split('_');
                hqcTiedosto = hqcPath + "\\" + Name[1];
                Microsoft.VisualBasic.FileSystem.Rename(merges[0], hqcTiedosto);
               
            }
                if(merges.Count()>1)
                {
                foreach (var i in merges)
                {
                    // tiedostot systemaattisesti
                    var tiedosto = new FileInfo(i);
                    // Each file is loaded whole, and StemKey elements are collected from anywhere
                    // in the document, not just from stems under ControlValues.
                    XDocument doc = XDocument.Load(tiedosto.FullName);
                    var tmp = new hqcMerge();
                    // Counts only the numeric keys of this file, so it is the key's position among
                    // that file's numeric keys.
                    int runkoIndeksi = 0;
                    tmp.hqcFile = tiedosto.FullName;
                    tmp.done = false ;
                    tmp.stemKeys =new List<string>();
                    //  Seuraava jakaa kaikki XML elementiin "StemKey" kuuluvat
                    //  treet listaan, lista summalist
                    var summalist = from stemKey in doc.Descendants(XName.Get("StemKey", "urn:skogforsk:stanford2010"))
                          select stemKey;
                    foreach (var s in summalist)
                    {
                        // Non-numeric keys are dropped entirely. They are neither merged by key
                        // nor able to make their file the base.
                        if (Versioned.IsNumeric(s.Value))
                        {
                            mergeTestiStemKey.Add(new defYhdistelmaKtr() { runkoNumero = Conversions.ToLong(s.Value), tiedostoNimi = i, indeksi = runkoIndeksi });
                            runkoIndeksi++;
                            tmp.stemKeys.Add(s.Value);
                            // The comparison is strict and x starts at 0, so on a tie the file
                            // read first stays the base. Example: A has keys 5 and 9 and B has 9;
                            // A is read first and stays the base.
                            if(Conversions.ToLong(s.Value)> x)
                            {
                                x = Conversions.ToLong(s.Value);
                                merge = tiedosto.FullName;
                            }
                            
                        }
                    }
                    hqcFiles.Add(tmp);
                }
                 // Keys are handled from the largest down. With A holding {1,2} and B holding {3},
                 // B is the base, and the order is 3, 2, 1: key 3 is skipped, and A is merged on
                 // key 2 and again on key 1.
                 mergeTestiStemKey = mergeTestiStemKey.OrderByDescending(mts => mts.runkoNumero).ToList();
                hqcTiedosto = Path.GetFileNameWithoutExtension(merge)+".hqc";
                // Relies on the name scheme of muodostaHQCTiedostonnimi, where the original name
                // is escaped so that its only underscore is the one after the timestamp. Name[1]
                // is then the escaped original name with ".hqc", as long as the stem keys hold no
                // underscore.
                var Name = hqcTiedosto.Split('_');
                hqcTiedosto = hqcPath +"\\"+Name[1];
                var MainHqc = XDocument.Load(new FileInfo(merge).FullName);
                // These four header values, read from the base, must equal those of every file
                // merged into it.
                string messageType = Lantevan.My.InternalXmlHelper.get_AttributeValue(MainHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")), XName.Get("messageType", ""));
                string version2 = Lantevan.My.InternalXmlHelper.get_AttributeValue(MainHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")), XName.Get("version", "")).ToString();
                string CountryCode = Lantevan.My.InternalXmlHelper.get_Value(MainHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("HarvestingQualityControlHeader", "urn:skogforsk:stanford2010")).Elements(XName.Get("CountryCode", "urn:skogforsk:stanford2010")));
                string machineKey = Lantevan.My.InternalXmlHelper.get_Value(MainHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Descendants(XName.Get("MachineKey", "urn:skogforsk:stanford2010")));

                // Käydään läpi kaikki runkonumerot järjestyksessä suurimmasta pienimpään
                // mergeTestiStemKey
                IEnumerator<XElement> temp;
                // One pass runs for each numeric key occurrence, not for each file. A file with
                // several keys is loaded, merged and saved once per key, and a key found twice
                // gives two passes.
                for (int indeksi = 0, loopTo = mergeTestiStemKey.Count - 1; indeksi <= loopTo; indeksi++)
                {
                    string hqcTiedostoNimi = "";
                    // The break leaves only the loop over one file's keys, so the search goes on
                    // through later files. When several files share a key, the last of them in
                    // hqcFiles order is chosen.
                    for (int indeksi2 = 0, loopTo1 = hqcFiles.Count - 1; indeksi2 <= loopTo1; indeksi2++)
                    {
                        for (int indeksi3 = 0, loopTo2 = hqcFiles[indeksi2].stemKeys.Count - 1; indeksi3 <= loopTo2; indeksi3++)
                        {
                            // Keys are matched as numbers, so a key written as "007" in a file
                            // matches its own entry.
                            if (Conversions.ToLong(hqcFiles[indeksi2].stemKeys[indeksi3]) == mergeTestiStemKey[indeksi].runkoNumero)
                            {
                                // StemKey löytyy
                                hqcTiedostoNimi = hqcFiles[indeksi2].hqcFile;
                                // hqcMerge is a struct, and the List indexer returns a copy.
                                // Setting done on the indexer result would not compile, so the
                                // copy is changed and written back.
                                hqcMerge tmp = hqcFiles[indeksi2]; tmp.done = true; hqcFiles[indeksi2] = tmp;
                                break;
                            }
                        }

                    }
                    // Nothing is merged for stems that live in the base file. hqcTiedostoNimi is
                    // never left empty here, since the keys were collected from those same files.
                    if (Operators.CompareString(hqcTiedostoNimi, merge, false) != 0)
                    {
                            var single = new FileInfo(hqcTiedostoNimi);
                            var singleHqc = XDocument.Load(single.FullName);
                            string messageTypeS = Lantevan.My.InternalXmlHelper.get_AttributeValue(singleHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")), XName.Get("messageType", ""));
                            string version2S = Lantevan.My.InternalXmlHelper.get_AttributeValue(singleHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")), XName.Get("version", "")).ToString();
                            string CountryCodeS = Lantevan.My.InternalXmlHelper.get_Value(singleHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("HarvestingQualityControlHeader", "urn:skogforsk:stanford2010")).Elements(XName.Get("CountryCode", "urn:skogforsk:stanford2010")));
                            string machineKeyS = Lantevan.My.InternalXmlHelper.get_Value(singleHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Descendants(XName.Get("MachineKey", "urn:skogforsk:stanford2010")));
                            // The version is taken from the file being merged. It only matters
                            // once the header check below has passed, and that check requires the
                            // same version text as the base, so it stands for both documents.
                            koord = Lantevan.My.InternalXmlHelper.get_AttributeValue(singleHqc.Descendants(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")), XName.Get("version", ""));
                            koord = koord.Replace(".", DecSep);
                            if (Versioned.IsNumeric(koord))
                            {
                                version = Conversions.ToDouble(koord);
                            }
                            // CompareString with false compares ordinally and case-sensitively,
                            // and it treats null as "". A header value missing in both files
                            // therefore counts as equal. The single & evaluates all four
                            // comparisons every time.
                            if (Operators.CompareString(messageTypeS, messageType, false) == 0 & Operators.CompareString(version2S, version2, false) == 0 & Operators.CompareString(CountryCodeS, CountryCode, false) == 0 & Operators.CompareString(machineKeyS, machineKey, false) == 0)
                            {
                                IEnumerable<XElement> perusRyhmat, uudetRyhmat;
                                // Below version 3, species group definitions sit inside
                                // ControlValues; from 3 on, they are direct children of Machine.
                                // The same rule is used for the base and for the merged file.
                                if (version < 3d)
                                {
                                    perusRyhmat = from speciesGroupKeys in MainHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("SpeciesGroupDefinition", "urn:skogforsk:stanford2010"))
                                                  select speciesGroupKeys;
                                }
                                else
                                {
                                    perusRyhmat = from speciesGroupKeys in MainHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("SpeciesGroupDefinition", "urn:skogforsk:stanford2010"))
                                                  select speciesGroupKeys;
                                }

                                if (version < 3d)
                                {
                                    uudetRyhmat = from speciesGroupKeys in singleHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("SpeciesGroupDefinition", "urn:skogforsk:stanford2010"))
                                                  select speciesGroupKeys;
                                }
                                else
                                {
                                    uudetRyhmat = from speciesGroupKeys in singleHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("SpeciesGroupDefinition", "urn:skogforsk:stanford2010"))
                                                  select speciesGroupKeys;
                                }

                                foreach (var uusiAlkio in uudetRyhmat)
                                {
                                    bool loytyi = false;
                                    // perusRyhmat is a deferred LINQ query, so each new enumerator
                                    // reads the base as it is now. A group added for one element
                                    // is therefore found for later elements with the same
                                    // SpeciesGroupKey, and is not added twice.
                                    temp = perusRyhmat.GetEnumerator();
                                    while (temp.MoveNext())
                                    {
                                        var perusAlkio = temp.Current;
                                        if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_Value(uusiAlkio.Elements(XName.Get("SpeciesGroupKey", "urn:skogforsk:stanford2010"))), Lantevan.My.InternalXmlHelper.get_Value(perusAlkio.Elements(XName.Get("SpeciesGroupKey", "urn:skogforsk:stanford2010"))), false) == 0)
                                        {
                                            loytyi = true;
                                            break;
                                        }
                                    }
                                    if (!loytyi)
                                    {
                                        // The missing group goes after the last
                                        // SpeciesGroupDefinition anywhere in the base, which works
                                        // for either version layout.
                                        MainHqc.Descendants(XName.Get("SpeciesGroupDefinition", "urn:skogforsk:stanford2010")).LastOrDefault().AddAfterSelf(uusiAlkio);
                                    }
                                }
                                // Lisää Products
                                IEnumerable<XElement> perusAlkiot,uudetAlkiot;

                                // Unlike species groups, products, objects and stems are always
                                // read from Machine/ControlValues, whatever the version.
                                perusAlkiot = from ProductKeys in MainHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("ProductDefinition", "urn:skogforsk:stanford2010"))
                                              select ProductKeys;

                                uudetAlkiot = from ProductKeys in singleHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("ProductDefinition", "urn:skogforsk:stanford2010"))
                                             select ProductKeys;

                                // Each product is matched by its ProductKey text and added only
                                // when the base has none with that key. Merging the same file
                                // again therefore adds nothing new.
                                foreach (var uusiAlkio in uudetAlkiot)
                                {
                                    bool loytyi = false;
                                    temp = perusAlkiot.GetEnumerator();
                                    while (temp.MoveNext())
                                    {
                                        var perusAlkio = temp.Current;
                                        if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_Value(uusiAlkio.Elements(XName.Get("ProductKey", "urn:skogforsk:stanford2010"))), Lantevan.My.InternalXmlHelper.get_Value(perusAlkio.Elements(XName.Get("ProductKey", "urn:skogforsk:stanford2010"))), false) == 0)
                                        {
                                            loytyi = true;
                                            break;
                                        }
                                    }
                                    if (!loytyi)
                                    {
                                        MainHqc.Descendants(XName.Get("ProductDefinition", "urn:skogforsk:stanford2010")).LastOrDefault().AddAfterSelf(uusiAlkio);
                                    }
                                }

                                // Lisää Objects
                                perusAlkiot = from ObjectKeys in MainHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("ObjectDefinition", "urn:skogforsk:stanford2010"))
                                              select ObjectKeys;

                                uudetAlkiot = from ObjectKeys in singleHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("ObjectDefinition", "urn:skogforsk:stanford2010"))
                                             select ObjectKeys;

                                // Objects are matched by ObjectKey text in the same way as
                                // products, so repeated passes over one file leave the base
                                // unchanged.
                                foreach (var uusiAlkio in uudetAlkiot)
                                {
                                    bool loytyi = false;
                                    temp = perusAlkiot.GetEnumerator();
                                    while (temp.MoveNext())
                                    {
                                        var perusAlkio = temp.Current;
                                        if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_Value(uusiAlkio.Elements(XName.Get("ObjectKey", "urn:skogforsk:stanford2010"))), Lantevan.My.InternalXmlHelper.get_Value(perusAlkio.Elements(XName.Get("ObjectKey", "urn:skogforsk:stanford2010"))), false) == 0)
                                        {
                                            loytyi = true;
                                            break;
                                        }
                                    }
                                    if (!loytyi)
                                    {
                                        // With the objects, or after the products where the base has none.
                                        (MainHqc.Descendants(XName.Get("ObjectDefinition", "urn:skogforsk:stanford2010")).LastOrDefault() ?? MainHqc.Descendants(XName.Get("ProductDefinition", "urn:skogforsk:stanford2010")).LastOrDefault()).AddAfterSelf(uusiAlkio);
                                    }
                                }

                                // Lisää runkotreet
                                perusAlkiot = from SKeys in MainHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("Stem", "urn:skogforsk:stanford2010"))
                                              select SKeys;

                                uudetAlkiot = from SKeys in singleHqc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("Stem", "urn:skogforsk:stanford2010"))
                                             select SKeys;

                                // Stems are matched by StemKey as text, so "7" and "07" count as
                                // different stems here, even though the search above treated them
                                // as one key.
                                foreach (var uusiAlkio in uudetAlkiot)
                                {
                                    bool loytyi = false;
                                    temp = perusAlkiot.GetEnumerator();
                                    while (temp.MoveNext())
                                    {
                                        var perusAlkio = temp.Current;
                                        if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_Value(uusiAlkio.Elements(XName.Get("StemKey", "urn:skogforsk:stanford2010"))), Lantevan.My.InternalXmlHelper.get_Value(perusAlkio.Elements(XName.Get("StemKey", "urn:skogforsk:stanford2010"))), false) == 0)
                                        {
                                            loytyi = true;
                                            break;
                                        }
                                    }
                                    if (!loytyi)
                                    {
                                        var OK = false;
                                        // The new stem goes before the last Stem of the base when
                                        // its key is larger than the key of any base stem, taken
                                        // in document order; otherwise it goes after the last
                                        // Stem. With base stems 10 and 5, a new 7 is larger than 5
                                        // and gives 10, 7, 5; a new 3 is larger than neither and
                                        // gives 10, 5, 3.
                                        foreach (var perusAlkio in perusAlkiot)
                                        {
                                            // Both keys are converted with Conversions.ToInteger
                                            // here, while the key search above uses ToLong.
                                            if (Conversions.ToInteger(Lantevan.My.InternalXmlHelper.get_Value(uusiAlkio.Elements(XName.Get("StemKey", "urn:skogforsk:stanford2010")))) > Conversions.ToInteger(Lantevan.My.InternalXmlHelper.get_Value(perusAlkio.Elements(XName.Get("StemKey", "urn:skogforsk:stanford2010")))))
                                            {
                                                MainHqc.Descendants(XName.Get("Stem", "urn:skogforsk:stanford2010")).LastOrDefault().AddBeforeSelf(uusiAlkio);
                                                OK = true;
                                                break; 
                                            }
                                        }
                                        if(!OK)
                                        {
                                            MainHqc.Descendants(XName.Get("Stem", "urn:skogforsk:stanford2010")).LastOrDefault().AddAfterSelf(uusiAlkio);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                // HQC MERGE ERROR virheen kirjaus
                                virheStr += "HQC merging error, base: " + merge + ", single: " + hqcTiedostoNimi + "\r\n";
                                virheStr += messageType + " vs " + messageTypeS + ", " + version2 + " vs " + version2S + ", " + CountryCode + " vs " + CountryCodeS + ", " + machineKey + " vs " + machineKeyS;
                            }
                            // Saving happens after every pass, even when the header check failed
                            // and nothing was added. If every key lies in the base file, no pass
                            // saves, yet the derived path is still returned.
                            MainHqc.Save(hqcTiedosto);
                    }
                }
            }
            return hqcTiedosto;
        }
        /// <summary>
        /// Both "." and "," become the culture's separator before parsing, so "1,5" and "1.5" both
        /// give 1.5 under any culture. Text that holds both, such as "1,234.5", then has two
        /// separators and gives 0, as does any text that fails to parse.
        /// </summary>
        protected internal double GetDouble(string doublestring)
        {
            double arvo;
            string DecSep = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            double.TryParse(Strings.Replace(Strings.Replace(doublestring,".",DecSep,1,-1,CompareMethod.Binary),",",DecSep,1,-1,CompareMethod.Binary), out arvo);
            return arvo;
        }
        /// <summary>
        /// Fills kertoimet with the butt-end extrapolation parameter values of the species group of
        /// stem runkoNro in hqcFile. Returns true when a matching species group was found, even if
        /// it yielded no values.
        /// </summary>
        protected internal bool haeRungonTyvikertoimet(string runkoNro, string hqcFile, List<string> kertoimet)
        {
            bool f = false;
            string DecSep = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            IEnumerable<XElement> summawg2, summawg1;
            // The list is cleared first, so a call that finds nothing, or fails, leaves it empty
            // or holding only what was added before the failure.
            kertoimet.Clear();
            //  Selvitetään hqc:n versio
            try
            {
                XDocument HQCdoc = XDocument.Load(hqcFile);
                string version2 = Lantevan.My.InternalXmlHelper.get_AttributeValue(HQCdoc.Descendants(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")), XName.Get("version", ""));
                //  Haetaan hqc:stä haluttu puu
                summawg1 = from rungot in HQCdoc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("Stem", "urn:skogforsk:stanford2010"))
                           where Operators.CompareString(Lantevan.My.InternalXmlHelper.get_Value(rungot.Elements(XName.Get("StemKey", "urn:skogforsk:stanford2010"))), runkoNro, false) == 0
                           select rungot;
                // The stem is matched by exact StemKey text, so "7" does not find a stem written
                // as "07". If no stem matches, the method returns false with an empty list.
                if (summawg1.Any())
                {
                    // Only a version beginning with "2" looks inside ControlValues; any other
                    // first character, including a missing version, looks directly under Machine.
                    if (Operators.CompareString(Strings.Mid(version2, 1, 1), "2", false) == 0)
                    {
                        summawg2 = from speciesGroupKeys in HQCdoc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("ControlValues", "urn:skogforsk:stanford2010")).Elements(XName.Get("SpeciesGroupDefinition", "urn:skogforsk:stanford2010"))
                                   select speciesGroupKeys;
                    }
                    else
                    {
                        summawg2 = from speciesGroupKeys in HQCdoc.Elements(XName.Get("HarvestingQualityControl", "urn:skogforsk:stanford2010")).Elements(XName.Get("Machine", "urn:skogforsk:stanford2010")).Elements(XName.Get("SpeciesGroupDefinition", "urn:skogforsk:stanford2010"))
                                   select speciesGroupKeys;
                    }
                    foreach (var s in summawg2)
                    {
                        // The stem's species group is the value of the first SpeciesGroupKey among
                        // the matched stems.
                        if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_Value(s.Elements(XName.Get("SpeciesGroupKey", "urn:skogforsk:stanford2010"))), Lantevan.My.InternalXmlHelper.get_Value(summawg1.Elements(XName.Get("SpeciesGroupKey", "urn:skogforsk:stanford2010"))), false) == 0)
                        {
                            f = true;
                            // The where clause reads the value of the group's first ParameterName,
                            // not the name paired with each value. It is therefore true for all of
                            // the group's ParameterValue elements, or for none of them.
                            var kertoimetLista = from cust in s.Elements(XName.Get("ButtEndProfileExtrapolation", "urn:skogforsk:stanford2010")).Elements(XName.Get("ButtEndProfileExtrapolationFunction", "urn:skogforsk:stanford2010")).Elements(XName.Get("Parameter", "urn:skogforsk:stanford2010")).Elements(XName.Get("ParameterValue", "urn:skogforsk:stanford2010"))
                                                 where Operators.CompareString(Lantevan.My.InternalXmlHelper.get_Value(s.Elements(XName.Get("ButtEndProfileExtrapolation", "urn:skogforsk:stanford2010")).Elements(XName.Get("ButtEndProfileExtrapolationFunction", "urn:skogforsk:stanford2010")).Elements(XName.Get("Parameter", "urn:skogforsk:stanford2010")).Elements(XName.Get("ParameterName", "urn:skogforsk:stanford2010"))), "a00", false) == 0
                                                 select cust;
                            // Values are added as their raw text, in document order; GetDouble can
                            // turn them into numbers.
                            for (int i = 0, loopTo = kertoimetLista.Count() - 1; i <= loopTo; i++)
                                kertoimet.Add(kertoimetLista.ElementAtOrDefault(i).Value);
                        }

                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, such as a missing file or malformed XML, is cleared and ignored,
                // and the method returns f as it stood at that point.
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }

            return f;
        }
        /// <summary>
        /// Returns the position of Code in the table as a byte, or 99 when it is not there.
        /// Matching is exact text: "250" gives 4, while "76" matches nothing because the table
        /// holds "076".
        /// </summary>
        protected internal byte convertCountryCode(string Code)
        {
            string[] CountryCodes = { "246", "752", "826", "276", "250","724","643","840","616","076","233","428","440","203"};
            byte ret = 99;
            for(int i=0, loopTo = (CountryCodes.Count() - 1); i <= loopTo; i++)
            {
                if(Operators.CompareString(CountryCodes[i], Code,false)==0)
                {
                    ret =Convert.ToByte(i);
                }
            }
            return ret;
        }
        /// <summary>
        /// Builds a file name of the form: every stem key followed by "#", a 14-digit timestamp,
        /// "_", the escaped name without its extension, ".", three 0/1 category digits, and "hqc".
        /// Example: keys 3, 4, 5, file "a_b.xml" and only M1 set give "3#4#5#" + timestamp +
        /// "_a[b.100hqc".
        /// </summary>
        protected internal string muodostaHQCTiedostonnimi(string filename,List<string> StemKeys, deflogMeasurementCategories logMeasurementCategory,string polku)
        {
            DateTime t = DateTime.Now;
            string fileOut = "";
            string stemKeysTiedostoon = "";
            // StemKeys must hold at least one key; the first and last keys are kept for the
            // shortened form below.
            string tmpA = StemKeys[0];
            string tmpE = StemKeys[StemKeys.Count - 1];
            string versio = "";
            int polkuL = polku.Length;
            // After escaping, the name holds no "_", so mergeHQC_V001 can split on the one
            // underscore after the timestamp to get the name back.
            filename=checkFileName(filename, 0);
            // The three digits are M1, M2 and M3 in that order, each 1 when set; the Machine,
            // Operator and Auditor flags set by getM2M3.
            versio += Conversions.ToString(Convert.ToInt32(logMeasurementCategory.M1));
            versio += Conversions.ToString(Convert.ToInt32(logMeasurementCategory.M2));
            versio += Conversions.ToString(Convert.ToInt32(logMeasurementCategory.M3));
            for (int i = 0, loopTo = (StemKeys.Count - 1); i <= loopTo; i++)
            {
                stemKeysTiedostoon = stemKeysTiedostoon + StemKeys[i] + "#";
            }
            fileOut = stemKeysTiedostoon + Strings.Format(t, "ddMMyyyyHHmmss") + "_" + Path.GetFileNameWithoutExtension(filename) + "." + versio + "hqc";
            // The folder path length is added to decide whether the name is too long. Only one
            // shorter form is tried: the first and last keys joined by "-", so the example becomes
            // "3-5#" + timestamp + "_a[b.100hqc".
            if ((fileOut.Length+polkuL) > 255)
            {
                fileOut = tmpA + "-" + tmpE + "#" + Strings.Format(t, "ddMMyyyyHHmmss") + "_" + Path.GetFileNameWithoutExtension(filename) + "." + versio + "hqc";
            }
            return fileOut;
        }
        /// <summary>
        /// Clears all three flags, then sets each one if at least one LogMeasurement element in the
        /// file has the matching logMeasurementCategory attribute. The match is exact and
        /// case-sensitive: "Machine" gives M1, "Operator" M2 and "Auditor" M3.
        /// </summary>
        protected internal void getM2M3(string filename,ref deflogMeasurementCategories logMeasurementCategory)
        {
            XDocument doc = XDocument.Load(filename);
            logMeasurementCategory.M1 = false;
            logMeasurementCategory.M2 = false;
            logMeasurementCategory.M3 = false;
            var uudetAlkiot = from stemKey in doc.Descendants(XName.Get("LogMeasurement", "urn:skogforsk:stanford2010"))
                         select stemKey;
            foreach (var d in uudetAlkiot)
            {
                if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_AttributeValue(d, XName.Get("logMeasurementCategory", "")), "Machine", false) == 0)
                {
                    logMeasurementCategory.M1 = true;
                }

                if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_AttributeValue(d, XName.Get("logMeasurementCategory", "")), "Operator", false) == 0)
                {
                    logMeasurementCategory.M2 = true;
                }

                if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_AttributeValue(d, XName.Get("logMeasurementCategory", "")), "Auditor", false) == 0)
                {
                    logMeasurementCategory.M3 = true;
                }
            }
            // 1 = konetiedot, 2 operaattoritiedot, 3 auditorin tiedot
        }
        /// <summary>
        /// Replaces StemKeys with the text of every StemKey element in the file, in document order,
        /// keeping duplicates and non-numeric values. Only when tapa is 1 are the category flags
        /// also read.
        /// </summary>
        protected internal void readStemKeysFromFile(string fileName, ref List<string> StemKeys,[ Optional ] ref deflogMeasurementCategories logMeasurementCategory, int tapa = 0)
        {
            StemKeys.Clear();
            XDocument doc = XDocument.Load(fileName);
            var summalist = from stemKey in doc.Descendants(XName.Get("StemKey", "urn:skogforsk:stanford2010"))
                            select stemKey;
            foreach (var d in summalist)
            {
                StemKeys.Add(d.Value);
            }
            // Unlike getM2M3, the flags are not cleared first; a flag that is already set stays
            // set even when the file has no such measurement.
            if (tapa==1)
            {         
            summalist = from stemKey in doc.Descendants(XName.Get("LogMeasurement", "urn:skogforsk:stanford2010"))
                        select stemKey;
            foreach (var d in summalist)
            {
                if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_AttributeValue(d, XName.Get("logMeasurementCategory", "")), "Machine", false) == 0)
                {
                    logMeasurementCategory.M1 = true;
                }

                if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_AttributeValue(d, XName.Get("logMeasurementCategory", "")), "Operator", false) == 0)
                {
                    logMeasurementCategory.M2 = true;
                }

                if (Operators.CompareString(Lantevan.My.InternalXmlHelper.get_AttributeValue(d, XName.Get("logMeasurementCategory", "")), "Auditor", false) == 0)
                {
                    logMeasurementCategory.M3 = true;
                }
            }
                // 1 = konetiedot, 2 operaattoritiedot, 3 auditorin tiedot
            }
        }
        /// <summary>
        /// Direction 0 turns "_" into "[" and "#" into "]"; direction 1 turns them back; any other
        /// value returns the name unchanged. Since direction 1 also converts brackets that were in
        /// the name from the start, "a[b" comes back as "a_b" whichever way it was written.
        /// </summary>
        internal string checkFileName(string filename, int suunta)
        {
            string[] merkkit ={"_","#" };
            string[] korvaukset = { "[","]"};
            if (suunta == 0)
            {
                for (int i = 0; i < merkkit.Length; i++)
                {
                    filename= filename.Replace(merkkit[i],korvaukset[i]);
                }
               
            }
            if (suunta == 1)
            {
                for (int i = 0; i < korvaukset.Length; i++)
                {
                    filename = filename.Replace(korvaukset[i],merkkit[i]);
                }
                
            }
            return filename;
        }
        /// <summary>
        /// One numeric StemKey found during a merge: the key as a number, the full path of the file
        /// that held it, and its position among that file's numeric keys.
        /// </summary>
        internal struct defYhdistelmaKtr { public long runkoNumero; public string tiedostoNimi; public int indeksi; }
        /// <summary>
        /// A file taking part in a merge: its full path, its numeric StemKey texts in document
        /// order, and a flag set once one of its keys has been looked up.
        /// </summary>
        private struct hqcMerge { public string hqcFile;public List<string> stemKeys;public bool done;}
    }
}
