/*
 * Builds a process-wide set of enabled features in a static sorted list, where only the presence
 * of a FeaturesEnum key counts and every value is null. LoadFeatures first adds a fixed set of
 * free features, then adds those found under the current user's key and then the local machine's
 * key, so the result is their union. Nothing ever removes a key, so a repeated call only re-adds
 * the same keys.
 */
using System.Collections;
using Microsoft.Win32;

namespace Ixnetra.News.Entities
{
    /// <summary>
    /// Summary description for Features.
    /// </summary>
    public class Features
    {
        /// <summary>
        /// Setting a key that already exists just overwrites its null value, so duplicates from
        /// several sources are harmless.
        /// </summary>
        public static SortedList Current = new SortedList();

        public static void LoadFeatures() {
            LoadFreeFeatures();
            // Try to read features from the user's home in the registry...
            LoadFeatures(Registry.CurrentUser);
            // Then read them from the LocalMachine as well...
            LoadFeatures(Registry.LocalMachine);
        }

        private static void LoadFreeFeatures() {
            Current[FeaturesEnum.StartUpPatch] = null;
            Current[FeaturesEnum.DeleteMembers] = null;
            Current[FeaturesEnum.ImprovedResizerInRebuild] = null;
            Current[FeaturesEnum.PackFullCube] = null;
            Current[FeaturesEnum.ExportToPdf] = null;
        }

        // Load features from a RegistryRoot file (user/machine)
        private static void LoadFeatures(RegistryKey rootRef) {
            RegistryKey topReg = rootRef;
            RegistryKey subReg = topReg.OpenSubKey("SOFTWARE\\Ixnetra\\NEWS");
            string temp="0";

            if(subReg != null) {
                // The value must be the string "1". A missing value, or a non-string value such as
                // a DWORD, gives null through the as-cast and leaves Scripting off.
                temp = subReg.GetValue("Scripting") as string;
                if (temp == "1")
                    Current[FeaturesEnum.Scripting] = null; 

                temp = subReg.GetValue("Key") as string;
                if(temp !=null && temp.Length>0 ) {
                    // Reads the value as three-digit numbers: "005012000" yields 5 and 12, and
                    // "000" is skipped. A chunk that int.Parse rejects is ignored by the empty
                    // catch, and the cast does not check that the number is a defined FeaturesEnum
                    // member.
                    for(int i = 0; i <temp.Length; i+=3) {
                        string sub = temp.Substring(i,3);
                        if(sub!="000") {
                            try{
                                Current[(FeaturesEnum)int.Parse(sub)] = null;
                            } catch{}
                        }
                    }
                }
                subReg.Close();
            }
            topReg.Close();

        }
    }
}
