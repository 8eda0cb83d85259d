/*
 * Turns a nine-character location code into a bay record, taking lane and position from the code
 * and the warehouse and antenna settings from the shared Configuration.
 */
using static RenroVo.Pridanor.TagVerify.App;

using System.Text.RegularExpressions;

namespace RenroVo.Pridanor.BayTagInit
{
    class PridanorBay
    {
        public string Warehouse { get; set; }
        public string Lane { get; set; }
        public string Position { get; set; }
        public ushort AntennaConfig { get; set; }

        public const string RegexMatch = "^[0-9A-Z]{3}[0-9A-Z]{2}[0-9A-Z]{2}[0-9A-Z]{2}$";


        public PridanorBay()
        {
        }

        public PridanorBay(string locationcode)
        {
            // A code that fails the pattern leaves every property at its default: null strings and
            // zero antenna config.
            if (Regex.IsMatch(locationcode, RegexMatch))
            {
                Warehouse = Configuration.BayTag_Warehouse;
                // For "ABC12XXYY", Lane is "ABC" and Position is "12".
                Lane = locationcode.Substring(0, 3);
                Position = locationcode.Substring(3, 2);
                AntennaConfig = Configuration.BayTag_AntConfig;
            }
        }
    }
}
