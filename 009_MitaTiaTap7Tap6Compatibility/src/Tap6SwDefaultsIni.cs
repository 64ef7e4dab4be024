/*
 * Loads land-use settings from an SWDefaults INI, found either by the fixed name "SWDefaults.ini"
 * in a TAP install folder or by a path given directly. Both constructors set empty maps, an empty
 * directory list, a 256-entry lookup array and false flags before reading, so every property is
 * non-null even when the INI has no "Land Use" section. ReadLandUseSettings reads the flags, then
 * builds the NLCD maps, then the MODIS maps, then the MODIS-to-NLCD table that depends on both,
 * then the list of existing land-use directories. Each name-to-code map comes from INI keys or,
 * when none are given, from built-in defaults. It is then joined with a fixed table of class
 * values by name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using NLog;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public class Tap6SwDefaultsIni
    {
        public Tap6SwDefaultsIni(String tapInstallPath, String tapUser)
        {
            tapInstallPath.ThrowIfNull();
            // A missing install folder is reported as FileNotFoundException.
            Validate.Require<FileNotFoundException>(Directory.Exists(tapInstallPath), "TAP install path " + tapInstallPath);
            AndersonToNlcd = new Dictionary<Byte, Byte>();
            NlcdToAnderson = new Dictionary<Byte, Byte>();
            AndersonToModis = new Dictionary<Byte, Byte>();
            ModisToAnderson = new Dictionary<Byte, Byte>();
            // 256 entries let any byte-valued MODIS class index the array directly. Entries that
            // are never mapped stay 0.
            ModisToNlcd = new Byte[(Byte.MaxValue)+1];
            Dirs = new List<String>();
            UseNlcd = UseModis = UseSwLulc = UseGlc = false;

            var fname = "SWDefaults";
            fname += ".ini";
            Read(Path.Combine(tapInstallPath, fname));
        }

        public Tap6SwDefaultsIni(String swdefaultsIniFilename)
        {
            swdefaultsIniFilename.ThrowIfNull();
            Validate.Require<FileNotFoundException>(File.Exists(swdefaultsIniFilename), "SwDefaults file does not exist " + swdefaultsIniFilename);

            AndersonToNlcd = new Dictionary<Byte, Byte>();
            NlcdToAnderson = new Dictionary<Byte, Byte>();
            AndersonToModis = new Dictionary<Byte, Byte>();
            ModisToAnderson = new Dictionary<Byte, Byte>();
            ModisToNlcd = new Byte[(Byte.MaxValue) + 1];
            Dirs = new List<String>();
            UseNlcd = UseModis = UseSwLulc = UseGlc = false;
            Read(swdefaultsIniFilename);
        }

        public Boolean UseNlcd
        {
            get;
            private set;
        }

        public Boolean UseModis
        {
            get;
            private set;
        }

        public Boolean UseSwLulc
        {
            get;
            private set;
        }

        public Boolean UseGlc
        {
            get;
            private set;
        }

        public IDictionary<Byte, Byte> AndersonToNlcd
        {
            get;
            private set;
        }

        public IDictionary<Byte, Byte> NlcdToAnderson
        {
            get;
            private set;
        }

        public IDictionary<Byte, Byte> AndersonToModis
        {
            get;
            private set;
        }

        public IDictionary<Byte, Byte> ModisToAnderson
        {
            get;
            private set;
        }

        /// <summary>
        /// Getter-only: the array is created in the constructor and filled in place by
        /// CreateModisToNlcdConversionTable.
        /// </summary>
        public Byte[] ModisToNlcd
        {
            get;            
        }

        public IList<String> Dirs
        {
            get;
            private set;
        }

        private void Read(String iniFullpath)
        {
            var ini = new IniFile();
            ini.Read(iniFullpath);
            // Any KeyNotFoundException during the land-use read turns all four flags off. Maps and
            // Dirs already assigned before the exception are kept. Parse errors such as
            // FormatException from Byte.Parse are not caught.
            try
            {
                ReadLandUseSettings(ini);
            }
            catch (KeyNotFoundException)
            {
                UseNlcd = UseModis = UseSwLulc = UseGlc = false;
            }
        }

        private void ReadLandUseSettings(IniFile ini)
        {
            // Without a "Land Use" section, the flags stay false and the maps and Dirs stay empty.
            if (!ini.SectionNames.Contains("Land Use"))
                return;
            IDictionary<String, String> sectionLu = ini.Section("Land Use");

            String val;
            if (sectionLu.TryGetValue("UseNlcd", out val))
            {
                // Any value other than "0" after trimming turns the flag on. For example, "1" and
                // "yes" give true, and " 0 " gives false.
                UseNlcd = val.Trim() != "0";
            }
            if (sectionLu.TryGetValue("UseModis", out val))
            {
                UseModis = val.Trim() != "0";
            }
            // When neither NLCD nor MODIS is enabled, UseSwLulc, UseGlc, the maps and Dirs are
            // left at their initial values.
            if (!UseNlcd && !UseModis)
                return; // no conversion
            if (sectionLu.TryGetValue("UseLUdata", out val))
                UseSwLulc = val.Trim() != "0";

            if (sectionLu.TryGetValue("UseGLCdata", out val))
                UseGlc = val.Trim() != "0";

            // NLCD
            var nlcdStrToAnderson = GetNlcdStrToAndersonCodeMap(sectionLu);
            CreateAndersonToNlcdMap(nlcdStrToAnderson);
            // MODIS
            var modisStrToAnderson = GetModisStrToAndersonCodeMap(sectionLu);
            CreateAndersonToModisMap(modisStrToAnderson);
            // Must follow both map builders, since it reads ModisToAnderson and AndersonToNlcd.
            CreateModisToNlcdConversionTable();

            // Land use directories
            ReadLandUseDirs(ini);
        }

        private Dictionary<String, Byte> GetNlcdStrToAndersonCodeMap(IDictionary<String, String> sectionLu)
        {
            var nlcdStrToAnderson = new Dictionary<String, byte>();
            // read keys from section
            foreach (var k in sectionLu.Keys.Where(skey => skey.StartsWith("NLCD2006_", StringComparison.OrdinalIgnoreCase)))
            {
                // The value must parse as a byte (0 to 255), or Byte.Parse throws. Keys keep the
                // case they have in the INI, and the name table they are matched against ignores
                // case.
                nlcdStrToAnderson[k] = Byte.Parse(sectionLu[k]);
            }
            // The defaults are used only when no "NLCD2006_" key exists at all; a partial set from
            // the INI is not merged with them.
            if (nlcdStrToAnderson.Count == 0)
            {
                // Several names share one Anderson code here (for example 11, 61 and 62), so the
                // Anderson-to-NLCD map built later keeps only one NLCD value per code.
                nlcdStrToAnderson["NLCD2006_Developed_Low_Intensity"] = 11;
                nlcdStrToAnderson["NLCD2006_Developed_Medium_Intensity"] = 16;
                nlcdStrToAnderson["NLCD2006_Developed_High_Intensity"] = 15;
                nlcdStrToAnderson["NLCD2006_Barren_Land_Rock_Sand_Clay"] = 77;
                nlcdStrToAnderson["NLCD2006_Deciduous_Forest"] = 41;
                nlcdStrToAnderson["NLCD2006_Evergreen_Forest"] = 42;
                nlcdStrToAnderson["NLCD2006_Mixed_Forest"] = 43;
                nlcdStrToAnderson["NLCD2006_Dwarf_Scrub_AK_only"] = 81;
                nlcdStrToAnderson["NLCD2006_Shrub_Scrub"] = 32;
                nlcdStrToAnderson["NLCD2006_Grassland_Herbaceous"] = 31;
                nlcdStrToAnderson["NLCD2006_Sedge_Herbaceous_AK_only"] = 82;
                nlcdStrToAnderson["NLCD2006_Lichens_AK_only"] = 83;
                nlcdStrToAnderson["NLCD2006_Moss_AK_only"] = 83;
                nlcdStrToAnderson["NLCD2006_Pasture_Hay"] = 21;
                nlcdStrToAnderson["NLCD2006_Cultivated_Crops"] = 21;
                nlcdStrToAnderson["NLCD2006_Woody_Wetlands"] = 61;
                nlcdStrToAnderson["NLCD2006_Emergent_Herbaceous_Wetlands"] = 62;
                nlcdStrToAnderson["NLCD2006_Unconsolidated_Shore"] = 72;
                nlcdStrToAnderson["NLCD2006_Palustrine_Forested_Wetland"] = 61;
                nlcdStrToAnderson["NLCD2006_Palustrine_Scrub_Shrub_Wetland"] = 61;
                nlcdStrToAnderson["NLCD2006_Estuarine_Forested_Wetland"] = 61;
                nlcdStrToAnderson["NLCD2006_Estuarine_Scrub_Shrub_Wetland"] = 61;
                nlcdStrToAnderson["NLCD2006_Palustrine_Emergent_Wetland_Persistent"] = 62;
                nlcdStrToAnderson["NLCD2006_Estuarine_Emergent_Wetland"] = 62;
                nlcdStrToAnderson["NLCD2006_Palustrine_Aquatic_Bed"] = 62;
                nlcdStrToAnderson["NLCD2006_Estuarine_Aquatic_Bed"] = 62;
                nlcdStrToAnderson["NLCD2006_Open_Water"] = 50;
                nlcdStrToAnderson["NLCD2006_Perennial_Ice_Snow"] = 91;
                nlcdStrToAnderson["NLCD2006_Developed_Open_Space"] = 11;
            }
            return nlcdStrToAnderson;
        }


        private void ReadLandUseDirs(IniFile ini)
        {
            if (!ini.SectionNames.Contains("LULC Directories"))
                return;

            var directories = ini.Section("LULC Directories");
            var lulcDirs = new List<String>(directories.Count);
            // Only the values are used, not the keys. Folders that do not exist are skipped, and
            // trailing separators are removed; for example, "D:\lulc\" becomes "D:\lulc".
            foreach (var dir in directories.Values)
            {
                // skip over directories that don't exist
                if (!Directory.Exists(dir))
                    continue;
                var d = dir.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
                lulcDirs.Add(d);
            }
            // Replaces Dirs even when no listed folder exists, leaving it empty.
            Dirs = lulcDirs;
        }


        private void CreateAndersonToNlcdMap(IDictionary<String, Byte> nlcdStrToAnderson)
        {
            // The fixed NLCD class value for each class name; lookups ignore case.
            var andersonStrToNlcd = new Dictionary<String, Byte>(StringComparer.OrdinalIgnoreCase);
            andersonStrToNlcd["NLCD2006_Open_Water"] = 11;
            andersonStrToNlcd["NLCD2006_Perennial_Ice_Snow"] = 12;
            andersonStrToNlcd["NLCD2006_Developed_Open_Space"] = 21;
            andersonStrToNlcd["NLCD2006_Developed_Low_Intensity"] = 22;
            andersonStrToNlcd["NLCD2006_Developed_Medium_Intensity"] = 23;
            andersonStrToNlcd["NLCD2006_Developed_High_Intensity"] = 24;
            andersonStrToNlcd["NLCD2006_Barren_Land_Rock_Sand_Clay"] = 31;
            andersonStrToNlcd["NLCD2006_Unconsolidated_Shore"] = 32;
            andersonStrToNlcd["NLCD2006_Deciduous_Forest"] = 41;
            andersonStrToNlcd["NLCD2006_Evergreen_Forest"] = 42;
            andersonStrToNlcd["NLCD2006_Mixed_Forest"] = 43;
            andersonStrToNlcd["NLCD2006_Dwarf_Scrub_AK_only"] = 51;
            andersonStrToNlcd["NLCD2006_Shrub_Scrub"] = 52;
            andersonStrToNlcd["NLCD2006_Grassland_Herbaceous"] = 71;
            andersonStrToNlcd["NLCD2006_Sedge_Herbaceous_AK_only"] = 72;
            andersonStrToNlcd["NLCD2006_Lichens_AK_only"] = 73;
            andersonStrToNlcd["NLCD2006_Moss_AK_only"] = 74;
            andersonStrToNlcd["NLCD2006_Pasture_Hay"] = 81;
            andersonStrToNlcd["NLCD2006_Cultivated_Crops"] = 82;
            andersonStrToNlcd["NLCD2006_Woody_Wetlands"] = 90;
            andersonStrToNlcd["NLCD2006_Emergent_Herbaceous_Wetlands"] = 95;
            andersonStrToNlcd["NLCD2006_Palustrine_Forested_Wetland"] = 91;
            andersonStrToNlcd["NLCD2006_Palustrine_Scrub_Shrub_Wetland"] = 92;
            andersonStrToNlcd["NLCD2006_Estuarine_Forested_Wetland"] = 93;
            andersonStrToNlcd["NLCD2006_Estuarine_Scrub_Shrub_Wetland"] = 94;
            andersonStrToNlcd["NLCD2006_Palustrine_Emergent_Wetland_Persistent"] = 96;
            andersonStrToNlcd["NLCD2006_Estuarine_Emergent_Wetland"] = 97;
            andersonStrToNlcd["NLCD2006_Palustrine_Aquatic_Bed"] = 98;
            andersonStrToNlcd["NLCD2006_Estuarine_Aquatic_Bed"] = 99;


            var andersonToNlcd = new Dictionary<Byte, Byte>();
            var nlcdToAnderson = new Dictionary<Byte, Byte>();

            // For each known name, both directions are stored. When several names share an
            // Anderson code, the name enumerated last sets AndersonToNlcd for that code.
            // NlcdToAnderson gets one entry per name, because every NLCD value in the table is
            // distinct.
            foreach (var kvp in nlcdStrToAnderson)
            {
                if (andersonStrToNlcd.ContainsKey(kvp.Key))
                {
                    andersonToNlcd[nlcdStrToAnderson[kvp.Key]] = andersonStrToNlcd[kvp.Key];
                    nlcdToAnderson[andersonStrToNlcd[kvp.Key]] = nlcdStrToAnderson[kvp.Key];
                }
                else
                {
                    // Names missing from the fixed table are logged and left out of both maps.
                    LogManager.GetCurrentClassLogger().Warn("Unknown NLCD string {0} = {1}", kvp.Key, kvp.Value);
                }
            }
            AndersonToNlcd = andersonToNlcd;
            NlcdToAnderson = nlcdToAnderson;
        }

        private Dictionary<String, Byte> GetModisStrToAndersonCodeMap(IDictionary<String, String> sectionLu)
        {
            var modisStrToAnderson = new Dictionary<String, byte>();
            // read keys from section
            foreach (var k in sectionLu.Keys.Where(skey => skey.StartsWith("MODIS2012_", StringComparison.OrdinalIgnoreCase)))
            {
                modisStrToAnderson[k] = Byte.Parse(sectionLu[k]);
            }
            if (modisStrToAnderson.Count == 0)
            {
                // Both Unclassified and Fill_Value map to Anderson code 0, so AndersonToModis[0]
                // becomes 254 or 255, whichever name is enumerated last.
                modisStrToAnderson["MODIS2012_Water"] = 50;
                modisStrToAnderson["MODIS2012_Evergreen_Needleleaf_forest"] = 42;
                modisStrToAnderson["MODIS2012_Evergreen_Broadleaf_Forest"] = 42;
                modisStrToAnderson["MODIS2012_Deciduous_Needleleaf_Forest"] = 41;
                modisStrToAnderson["MODIS2012_Deciduous_Broadleaf_Forest"] = 41;
                modisStrToAnderson["MODIS2012_Mixed_Forest"] = 43;
                modisStrToAnderson["MODIS2012_Closed_Shrublands"] = 32;
                modisStrToAnderson["MODIS2012_Open_Shrublands"] = 32;
                modisStrToAnderson["MODIS2012_Woody_Savannas"] = 33;
                modisStrToAnderson["MODIS2012_Savannas"] = 30;
                modisStrToAnderson["MODIS2012_Grasslands"] = 31;
                modisStrToAnderson["MODIS2012_Permanent_Wetlands"] = 60;
                modisStrToAnderson["MODIS2012_Croplands"] = 21;
                modisStrToAnderson["MODIS2012_Urban_And_Built_up"] = 10;
                modisStrToAnderson["MODIS2012_Cropland_Natural_Vegetation_Mosaic"] = 20;
                modisStrToAnderson["MODIS2012_Snow_And_Ice"] = 90;
                modisStrToAnderson["MODIS2012_Barren_Or_Sparsely_Vegetated"] = 70;
                modisStrToAnderson["MODIS2012_Unclassified"] = 0;
                modisStrToAnderson["MODIS2012_Fill_Value"] = 0;
            }
            return modisStrToAnderson;
        }

        private void CreateAndersonToModisMap(IDictionary<String, Byte> modisStrToAnderson)
        {
            var andersonStrToModis = new Dictionary<String, Byte>(StringComparer.OrdinalIgnoreCase);
            // The fixed MODIS class values: 0 to 16 for the named classes, plus 254 and 255 for
            // unclassified and fill.
            andersonStrToModis["MODIS2012_Water"] = 0;
            andersonStrToModis["MODIS2012_Evergreen_Needleleaf_forest"] = 1;
            andersonStrToModis["MODIS2012_Evergreen_Broadleaf_Forest"] = 2;
            andersonStrToModis["MODIS2012_Deciduous_Needleleaf_Forest"] = 3;
            andersonStrToModis["MODIS2012_Deciduous_Broadleaf_Forest"] = 4;
            andersonStrToModis["MODIS2012_Mixed_Forest"] = 5;
            andersonStrToModis["MODIS2012_Closed_Shrublands"] = 6;
            andersonStrToModis["MODIS2012_Open_Shrublands"] = 7;
            andersonStrToModis["MODIS2012_Woody_Savannas"] = 8;
            andersonStrToModis["MODIS2012_Savannas"] = 9;
            andersonStrToModis["MODIS2012_Grasslands"] = 10;
            andersonStrToModis["MODIS2012_Permanent_Wetlands"] = 11;
            andersonStrToModis["MODIS2012_Croplands"] = 12;
            andersonStrToModis["MODIS2012_Urban_And_Built_up"] = 13;
            andersonStrToModis["MODIS2012_Cropland_Natural_Vegetation_Mosaic"] = 14;
            andersonStrToModis["MODIS2012_Snow_And_Ice"] = 15;
            andersonStrToModis["MODIS2012_Barren_Or_Sparsely_Vegetated"] = 16;
            andersonStrToModis["MODIS2012_Unclassified"] = 254;
            andersonStrToModis["MODIS2012_Fill_Value"] = 255;

            var andersonToModis = new Dictionary<Byte, Byte>();
            var modisToAnderson = new Dictionary<Byte, Byte>();
            // This follows the same rule as the NLCD maps. For example, both evergreen forest
            // classes default to 42, so AndersonToModis[42] ends as 1 or 2.
            foreach (var kvp in modisStrToAnderson)
            {
                if (andersonStrToModis.ContainsKey(kvp.Key))
                {
                    andersonToModis[modisStrToAnderson[kvp.Key]] = andersonStrToModis[kvp.Key];
                    modisToAnderson[andersonStrToModis[kvp.Key]] = modisStrToAnderson[kvp.Key];
                }
                else
                {
                    LogManager.GetCurrentClassLogger().Warn("Unknown MODIS string {0} = {1}", kvp.Key, kvp.Value);
                }
            }
            AndersonToModis = andersonToModis;
            ModisToAnderson = modisToAnderson;
        }

        private void CreateModisToNlcdConversionTable()
        {
            // Chains MODIS to Anderson to NLCD. With the defaults, MODIS 0 maps to Anderson 50,
            // and then to NLCD 11 through Open_Water. MODIS 8 maps to Anderson 33, which has no
            // NLCD entry, so it gets 255.
            foreach (var kvp in ModisToAnderson)
            {
                byte modisvalue = kvp.Key;
                byte anderson = kvp.Value;
                byte nlcd;
                if (!AndersonToNlcd.TryGetValue(anderson, out nlcd))
                {
                    // 255 marks a MODIS class whose Anderson code has no NLCD counterpart. A MODIS
                    // value absent from ModisToAnderson keeps 0 instead.
                    nlcd = 255;
                }
                ModisToNlcd[modisvalue] = nlcd;
            }
        }
    }
}
