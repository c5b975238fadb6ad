// Stand-in for the NetAddress library: parses a US address line (street, suite, PO box, rural route) and a
// city/state/ZIP line into their parts, standardises USPS abbreviations, rates the quality of each parse and
// cases the result (Mixed, Upper, None). The tables are built in, so no reference file is needed.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace NetAddress
{
    public class NetAddress
    {
        private static readonly Dictionary<string, string> Suffixes = Table(
            "ALLEY=ALY,ALY=ALY,AVENUE=AVE,AVE=AVE,AV=AVE,BOULEVARD=BLVD,BLVD=BLVD,CIRCLE=CIR,CIR=CIR,COURT=CT,CT=CT," +
            "COVE=CV,CV=CV,CROSSING=XING,XING=XING,DRIVE=DR,DR=DR,EXPRESSWAY=EXPY,EXPY=EXPY,FREEWAY=FWY,FWY=FWY," +
            "HIGHWAY=HWY,HWY=HWY,LANE=LN,LN=LN,LOOP=LOOP,PARKWAY=PKWY,PKWY=PKWY,PLACE=PL,PL=PL,PLAZA=PLZ,PLZ=PLZ," +
            "POINT=PT,PT=PT,ROAD=RD,RD=RD,ROUTE=RTE,RTE=RTE,SQUARE=SQ,SQ=SQ,STREET=ST,ST=ST,STR=ST,TERRACE=TER,TER=TER," +
            "TRAIL=TRL,TRL=TRL,TURNPIKE=TPKE,TPKE=TPKE,WAY=WAY,WY=WAY,RUN=RUN,PATH=PATH,PIKE=PIKE,WALK=WALK,HILL=HL,HL=HL");
        private static readonly Dictionary<string, string> Directions = Table(
            "N=N,NORTH=N,S=S,SOUTH=S,E=E,EAST=E,W=W,WEST=W,NE=NE,NORTHEAST=NE,NW=NW,NORTHWEST=NW,SE=SE,SOUTHEAST=SE,SW=SW,SOUTHWEST=SW");
        private static readonly Dictionary<string, string> SuiteTypes = Table(
            "APARTMENT=APT,APT=APT,SUITE=STE,STE=STE,UNIT=UNIT,#=#,NO=#,FLOOR=FL,FL=FL,ROOM=RM,RM=RM,BUILDING=BLDG,BLDG=BLDG," +
            "DEPARTMENT=DEPT,DEPT=DEPT,LOT=LOT,SPACE=SPC,SPC=SPC,TRAILER=TRLR,TRLR=TRLR,OFFICE=OFC,OFC=OFC,PIER=PIER,SLIP=SLIP," +
            "BASEMENT=BSMT,BSMT=BSMT,PENTHOUSE=PH,PH=PH,REAR=REAR,FRONT=FRNT,FRNT=FRNT");
        private static readonly Dictionary<string, string> BoxTypes = Table("RR=RR,RURAL ROUTE=RR,HC=HC,HIGHWAY CONTRACT=HC,PSC=PSC,CMR=CMR,UNIT=UNIT");
        private static readonly Dictionary<string, string> States = Table(
            "AL=AL,ALABAMA=AL,AK=AK,ALASKA=AK,AZ=AZ,ARIZONA=AZ,AR=AR,ARKANSAS=AR,CA=CA,CALIFORNIA=CA,CO=CO,COLORADO=CO," +
            "CT=CT,CONNECTICUT=CT,DE=DE,DELAWARE=DE,DC=DC,DISTRICT OF COLUMBIA=DC,FL=FL,FLORIDA=FL,GA=GA,GEORGIA=GA,HI=HI,HAWAII=HI," +
            "ID=ID,IDAHO=ID,IL=IL,ILLINOIS=IL,IN=IN,INDIANA=IN,IA=IA,IOWA=IA,KS=KS,KANSAS=KS,KY=KY,KENTUCKY=KY,LA=LA,LOUISIANA=LA," +
            "ME=ME,MAINE=ME,MD=MD,MARYLAND=MD,MA=MA,MASSACHUSETTS=MA,MI=MI,MICHIGAN=MI,MN=MN,MINNESOTA=MN,MS=MS,MISSISSIPPI=MS," +
            "MO=MO,MISSOURI=MO,MT=MT,MONTANA=MT,NE=NE,NEBRASKA=NE,NV=NV,NEVADA=NV,NH=NH,NEW HAMPSHIRE=NH,NJ=NJ,NEW JERSEY=NJ," +
            "NM=NM,NEW MEXICO=NM,NY=NY,NEW YORK=NY,NC=NC,NORTH CAROLINA=NC,ND=ND,NORTH DAKOTA=ND,OH=OH,OHIO=OH,OK=OK,OKLAHOMA=OK," +
            "OR=OR,OREGON=OR,PA=PA,PENNSYLVANIA=PA,RI=RI,RHODE ISLAND=RI,SC=SC,SOUTH CAROLINA=SC,SD=SD,SOUTH DAKOTA=SD," +
            "TN=TN,TENNESSEE=TN,TX=TX,TEXAS=TX,UT=UT,UTAH=UT,VT=VT,VERMONT=VT,VA=VA,VIRGINIA=VA,WA=WA,WASHINGTON=WA," +
            "WV=WV,WEST VIRGINIA=WV,WI=WI,WISCONSIN=WI,WY=WY,WYOMING=WY,PR=PR,PUERTO RICO=PR,GU=GU,GUAM=GU,VI=VI,VIRGIN ISLANDS=VI," +
            "AS=AS,AMERICAN SAMOA=AS,MP=MP,AA=AA,AE=AE,AP=AP");
        private static readonly string[] CountryNames = { "UNITED STATES OF AMERICA", "UNITED STATES", "USA", "US", "U S A", "U S" };
        private static readonly Regex ZipPattern = new Regex(@"^(\d{5})(?:-?(\d{4}))?$");
        private static readonly Regex HouseNumber = new Regex(@"^\d+[A-Z]?(-\d+[A-Z]?)?$|^\d+/\d+$", RegexOptions.IgnoreCase);

        private static Dictionary<string, string> Table(string pairs) =>
            pairs.Split(',').Select(p => p.Split('=')).ToDictionary(p => p[0], p => p[1], StringComparer.OrdinalIgnoreCase);

        /// <summary>The library's own licence fields; the stand-in keeps them and needs none.</summary>
        public string Static_Key_Name { get; set; }
        public string Static_Key { get; set; }
        public string Reference_File_Path { get; set; }

        public string Address_In { get; set; } = string.Empty;
        public string CSZ_In { get; set; } = string.Empty;

        /// <summary>True when Address_In holds the street and the city, state and ZIP together.</summary>
        public bool Address_CSZ_Combined { get; set; }
        public string Address_CSZ_Delimiter { get; set; } = string.Empty;

        /// <summary>"Mixed", "Upper" or "None" (as typed).</summary>
        public string Capitalization { get; set; } = "Mixed";
        public string Output_Case { get => Capitalization; set => Capitalization = value; }

        public string Return_Code { get; private set; } = string.Empty;
        public string Address_Out { get; private set; } = string.Empty;
        public string Address_Out_Street { get; private set; } = string.Empty;
        public string Address_Out_Suite { get; private set; } = string.Empty;
        public string Address_Leading_Data { get; private set; } = string.Empty;
        public string Address_Trailing_Data { get; private set; } = string.Empty;
        public string Street_Number { get; private set; } = string.Empty;
        public string Street_Pre_Dir { get; private set; } = string.Empty;
        public string Street_Name { get; private set; } = string.Empty;
        public string Street_Suffix { get; private set; } = string.Empty;
        public string Street_Post_Dir { get; private set; } = string.Empty;
        public string Suite_Type { get; private set; } = string.Empty;
        public string Suite_Number { get; private set; } = string.Empty;
        public string Box_Type { get; private set; } = string.Empty;
        public string Box_Type_Number { get; private set; } = string.Empty;
        public string Box { get; private set; } = string.Empty;
        public string Box_Number { get; private set; } = string.Empty;
        public string City { get; private set; } = string.Empty;
        public string State { get; private set; } = string.Empty;
        public string Zip { get; private set; } = string.Empty;
        public string Zip4 { get; private set; } = string.Empty;
        public string Country { get; private set; } = string.Empty;

        /// <summary>"High", "Medium" or "Low".</summary>
        public string Address_Quality { get; private set; } = "Low";
        public string CSZ_Quality { get; private set; } = "Low";

        public void Clear()
        {
            Address_In = CSZ_In = string.Empty;
            Return_Code = Address_Out = Address_Out_Street = Address_Out_Suite = Address_Leading_Data = Address_Trailing_Data = string.Empty;
            Street_Number = Street_Pre_Dir = Street_Name = Street_Suffix = Street_Post_Dir = string.Empty;
            Suite_Type = Suite_Number = Box_Type = Box_Type_Number = Box = Box_Number = string.Empty;
            City = State = Zip = Zip4 = Country = string.Empty;
            Address_Quality = CSZ_Quality = "Low";
        }

        private static List<string> Tokens(string text) =>
            Regex.Matches((text ?? string.Empty).Replace(".", " "), @"#|[^\s,#]+|,").Cast<Match>().Select(m => m.Value).ToList();

        public void Parse()
        {
            string addressIn = Address_In ?? string.Empty, cszIn = CSZ_In ?? string.Empty;
            Clear();
            Address_In = addressIn;
            CSZ_In = cszIn;

            var street = Tokens(addressIn);
            List<string> csz;
            if (Address_CSZ_Combined)
                SplitCombined(street, out street, out csz);
            else
                csz = Tokens(cszIn);
            ParseCityStateZip(csz.Where(t => t != ",").ToList());
            ParseStreet(street);
            ApplyCase();
        }

        /// <summary>The city, state and ZIP are the part after the last comma, or the words after the street's suffix or suite.</summary>
        private static void SplitCombined(List<string> all, out List<string> street, out List<string> csz)
        {
            int comma = all.IndexOf(",");
            if (comma >= 0)
            {
                street = all.Take(comma).ToList();
                csz = all.Skip(comma + 1).ToList();
                return;
            }
            // Words before the state/ZIP that the street may take: at least one is left for the city.
            int limit = new NetAddress().ParseCityStateZip(all) - 1;
            int cut = 0;
            for (int i = 1; i < limit; i++)
            {
                bool suffixEnd = Suffixes.ContainsKey(all[i]);
                bool suiteEnd = i > 0 && (SuiteTypes.ContainsKey(all[i - 1]) || all[i - 1] == "#") && i + 1 < all.Count;
                bool boxEnd = (all[i - 1].Equals("BOX", StringComparison.OrdinalIgnoreCase) || BoxTypes.ContainsKey(all[i - 1])) && char.IsDigit(all[i][0]);
                if (suffixEnd || suiteEnd || boxEnd)
                    cut = i + 1;
                if (cut > 0 && i + 1 < limit && Directions.ContainsKey(all[i + 1]) && all[i + 1].Length <= 2 && suffixEnd)
                    cut = i + 2;
            }
            if (cut == 0)
            {
                int word = all.Count > 1 ? all.FindIndex(1, t => !char.IsDigit(t[0])) : -1;
                cut = word < 0 ? all.Count : Math.Max(1, Math.Min(word + 1, limit));
            }
            street = all.Take(cut).ToList();
            csz = all.Skip(cut).ToList();
        }

        /// <summary>Fills Country, Zip, Zip4, State and City; returns the number of words taken by the city.</summary>
        private int ParseCityStateZip(List<string> tokens)
        {
            int end = tokens.Count;
            foreach (string country in CountryNames)
            {
                var words = country.Split(' ');
                if (end >= words.Length && tokens.Skip(end - words.Length).Take(words.Length).SequenceEqual(words, StringComparer.OrdinalIgnoreCase))
                {
                    Country = "US";
                    end -= words.Length;
                    break;
                }
            }
            if (end > 0)
            {
                var zip = ZipPattern.Match(tokens[end - 1]);
                if (zip.Success)
                {
                    Zip = zip.Groups[1].Value;
                    Zip4 = zip.Groups[2].Value;
                    end--;
                }
                else if (end > 1 && ZipPattern.IsMatch(tokens[end - 2]) && Regex.IsMatch(tokens[end - 1], @"^-?\d{4}$"))
                {
                    Zip = tokens[end - 2];
                    Zip4 = tokens[end - 1].TrimStart('-');
                    end -= 2;
                }
            }
            for (int words = Math.Min(3, end); words >= 1; words--)
            {
                string candidate = string.Join(" ", tokens.Skip(end - words).Take(words));
                if (States.TryGetValue(candidate, out string code) && (words > 1 || end > 1 || candidate.Length == 2))
                {
                    State = code;
                    end -= words;
                    break;
                }
            }
            City = string.Join(" ", tokens.Take(end));
            if (Country.Length == 0 && (State.Length > 0 || Zip.Length > 0))
                Country = "US";
            int found = (City.Length > 0 ? 1 : 0) + (State.Length > 0 ? 1 : 0) + (Zip.Length > 0 ? 1 : 0);
            CSZ_Quality = found == 3 ? "High" : found == 2 ? "Medium" : "Low";
            return end;
        }

        private void ParseStreet(List<string> tokens)
        {
            tokens = tokens.Where(t => t != ",").ToList();
            int i = 0;
            var leading = new List<string>();

            // PO box and rural route / highway contract forms.
            for (int start = 0; start < tokens.Count; start++)
            {
                int j = start;
                string t = tokens[j].ToUpperInvariant();
                if (t == "PO" || t == "P" && j + 1 < tokens.Count && tokens[j + 1].Equals("O", StringComparison.OrdinalIgnoreCase)
                    || t == "POST" || t == "BOX" || t == "POB")
                {
                    if (t == "P") j++;
                    if (t == "POST" && j + 1 < tokens.Count && tokens[j + 1].Equals("OFFICE", StringComparison.OrdinalIgnoreCase)) j++;
                    if (t != "BOX" && j + 1 < tokens.Count && tokens[j + 1].Equals("BOX", StringComparison.OrdinalIgnoreCase)) j++;
                    if (j + 1 < tokens.Count && char.IsDigit(tokens[j + 1][0]) && (t != "POST" || tokens[j].Equals("BOX", StringComparison.OrdinalIgnoreCase)))
                    {
                        Address_Leading_Data = string.Join(" ", tokens.Take(start));
                        Box = "PO Box";
                        Box_Number = tokens[j + 1];
                        Address_Trailing_Data = string.Join(" ", tokens.Skip(j + 2));
                        Address_Out_Street = Box + " " + Box_Number;
                        Address_Out = Address_Out_Street;
                        Address_Quality = "High";
                        return;
                    }
                }
                string pair = j + 1 < tokens.Count ? t + " " + tokens[j + 1].ToUpperInvariant() : t;
                string boxType = BoxTypes.TryGetValue(pair, out string two) ? two : (t != "UNIT" && BoxTypes.TryGetValue(t, out string one) ? one : null);
                if (boxType != null)
                {
                    j += BoxTypes.ContainsKey(pair) ? 2 : 1;
                    if (j < tokens.Count && char.IsDigit(tokens[j][0]))
                    {
                        Address_Leading_Data = string.Join(" ", tokens.Take(start));
                        Box_Type = boxType;
                        Box_Type_Number = tokens[j++];
                        if (j + 1 < tokens.Count && tokens[j].Equals("BOX", StringComparison.OrdinalIgnoreCase))
                        {
                            Box = "Box";
                            Box_Number = tokens[j + 1];
                            j += 2;
                        }
                        Address_Trailing_Data = string.Join(" ", tokens.Skip(j));
                        Address_Out_Street = (Box_Type + " " + Box_Type_Number + (Box.Length > 0 ? " " + Box + " " + Box_Number : string.Empty));
                        Address_Out = Address_Out_Street;
                        Address_Quality = Box.Length > 0 ? "High" : "Medium";
                        return;
                    }
                }
            }

            // Leading data: everything before the house number.
            while (i < tokens.Count && !HouseNumber.IsMatch(tokens[i]))
                leading.Add(tokens[i++]);
            if (i == tokens.Count)
            {
                Address_Leading_Data = string.Join(" ", leading);
                Address_Quality = "Low";
                return;
            }
            Address_Leading_Data = string.Join(" ", leading);
            Street_Number = tokens[i++];
            if (i < tokens.Count && Regex.IsMatch(tokens[i], @"^\d+/\d+$"))
                Street_Number += " " + tokens[i++];

            // Suite: the first suite type word (or #) after the street name.
            int suiteAt = -1;
            for (int k = i + 1; k < tokens.Count; k++)
            {
                if (SuiteTypes.ContainsKey(tokens[k]) && (tokens[k] == "#" || k + 1 < tokens.Count || tokens[k].Equals("REAR", StringComparison.OrdinalIgnoreCase) || tokens[k].Equals("FRONT", StringComparison.OrdinalIgnoreCase) || tokens[k].Equals("BSMT", StringComparison.OrdinalIgnoreCase)))
                {
                    suiteAt = k;
                    break;
                }
            }
            int streetEnd = suiteAt >= 0 ? suiteAt : tokens.Count;
            var name = tokens.Skip(i).Take(streetEnd - i).ToList();

            if (name.Count > 1 && Directions.TryGetValue(name[0], out string pre))
            {
                Street_Pre_Dir = pre;
                name.RemoveAt(0);
            }
            // The suffix is the last suffix word, followed at most by a direction.
            int suffixAt = -1;
            for (int k = name.Count - 1; k >= 1; k--)
            {
                if (Suffixes.ContainsKey(name[k]))
                {
                    suffixAt = k;
                    break;
                }
            }
            var trailing = new List<string>();
            if (suffixAt >= 0)
            {
                Street_Suffix = Suffixes[name[suffixAt]];
                var after = name.Skip(suffixAt + 1).ToList();
                if (after.Count > 0 && Directions.TryGetValue(after[0], out string post))
                {
                    Street_Post_Dir = post;
                    after.RemoveAt(0);
                }
                trailing.AddRange(after);
                name = name.Take(suffixAt).ToList();
            }
            else if (name.Count > 1 && Directions.TryGetValue(name[name.Count - 1], out string post))
            {
                Street_Post_Dir = post;
                name.RemoveAt(name.Count - 1);
            }
            Street_Name = string.Join(" ", name);

            if (suiteAt >= 0)
            {
                Suite_Type = SuiteTypes[tokens[suiteAt]];
                int k = suiteAt + 1;
                if (k < tokens.Count && tokens[k] == "#")
                    k++;
                if (k < tokens.Count && (char.IsDigit(tokens[k][0]) || tokens[k].Length <= 2))
                    Suite_Number = tokens[k++];
                trailing.AddRange(tokens.Skip(k));
            }
            Address_Trailing_Data = string.Join(" ", trailing);

            Address_Out_Street = string.Join(" ", new[] { Street_Number, Street_Pre_Dir, Street_Name, Street_Suffix, Street_Post_Dir }.Where(s => s.Length > 0));
            Address_Out_Suite = string.Join(" ", new[] { Suite_Type, Suite_Number }.Where(s => s.Length > 0));
            Address_Out = string.Join(" ", new[] { Address_Out_Street, Address_Out_Suite }.Where(s => s.Length > 0));
            Address_Quality = Street_Name.Length == 0 ? "Low" : Street_Suffix.Length > 0 ? "High" : "Medium";
        }

        private void ApplyCase()
        {
            string mode = (Capitalization ?? "Mixed").Trim().ToUpperInvariant();
            if (mode == "NONE")
                return;
            Func<string, string> word = mode == "UPPER" ? (Func<string, string>)(s => s.ToUpperInvariant()) : Mixed;
            Address_Out_Street = word(Address_Out_Street);
            Address_Out_Suite = word(Address_Out_Suite);
            Address_Out = word(Address_Out);
            Address_Leading_Data = word(Address_Leading_Data);
            Address_Trailing_Data = word(Address_Trailing_Data);
            Street_Name = word(Street_Name);
            Street_Suffix = word(Street_Suffix);
            Suite_Type = word(Suite_Type);
            Suite_Number = Suite_Number.ToUpperInvariant();
            Box = word(Box);
            City = word(City);
        }

        /// <summary>Capitalises each word; directions, box types, states and ordinals keep their usual form.</summary>
        private static string Mixed(string text)
        {
            return Regex.Replace(text ?? string.Empty, @"[^\s]+", m =>
            {
                string w = m.Value;
                string upper = w.ToUpperInvariant();
                if (Directions.ContainsKey(upper) && upper.Length <= 2 || upper == "PO" || BoxTypes.ContainsValue(upper) || Regex.IsMatch(upper, @"\d"))
                    return Regex.IsMatch(upper, @"^\d+(ST|ND|RD|TH)$") ? upper.ToLowerInvariant() : upper;
                return char.ToUpper(w[0], CultureInfo.InvariantCulture) + w.Substring(1).ToLowerInvariant();
            });
        }
    }
}
