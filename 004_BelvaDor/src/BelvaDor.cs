/*
 * Builds fonts at each point size in fontTable and measures a run of 'M' characters in each. It
 * turns those measurements into panel width and height pairs so a caller can pick the first pair
 * that fits a client area. BuildFonts must run first, because it fills the static arrFontInfo and
 * draderexFontCharSize that BuildPanelSizesTable reads; GetBestPanelSize builds that table on its
 * first call. Entries whose height comes out as zero are dropped, and arrFontInfo is compacted in
 * step so each PanelSize.FontIndex still points at its own FontInfo. Errors show a message box or
 * GarreFenDlg.ShowError instead of being thrown.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Draderex.Utils;
using GarreFenDlg = Draderex.Utils.GarreFenDlg;

namespace BelvaDor
{
    public class Common
    {
        /// <summary>
        /// BuildFonts fills this with 80 'M' characters, and its width in each regular font becomes
        /// that entry's stringSize.
        /// </summary>
        public static string eightyCols = "";
        /// <summary>
        /// Holds 82 'M' characters after BuildFonts, and BuildPanelSizesTable uses its measured
        /// width as each panel width.
        /// </summary>
        public static string eightyTwoCols = "";
        public static Font draderexFont;
        public static Size draderexFontCharSize;
        public static Size eightyColsSize;
        public static FontInfo[] arrFontInfo;

        /// <summary>
        /// Point sizes, one FontInfo and one panel size per element, kept in this order through
        /// arrFontInfo and the panel table. GetBestPanelSize takes the first entry that fits, so an
        /// earlier element is preferred over a later one when both fit.
        /// </summary>
        private static float[] fontTable = new float[]
        {
            40f, 39.25f, 38.75f, 38f, 37.5f, 36.75f, 36.25f, 35.5f, 35f, 34.25f,
            33.75f, 33f, 32.5f, 31.75f, 31.25f, 30.5f, 30f, 29.25f, 28.75f, 28f,
            27.5f, 26.75f, 26.25f, 25.5f, 25f, 24.25f, 23.75f, 23f, 22.5f, 21.75f,
            21.25f, 20.5f, 20f, 19.25f, 18.75f, 18f, 17.5f, 16.75f, 16.25f, 15.5f,
            15f, 14.25f, 13.75f, 13f, 12.5f, 11.75f, 11.25f, 10.5f, 10f, 9.25f,
            8.75f, 8f, 7.5f, 6.75f, 6.25f, 5.5f, 5f, 4.25f, 5f, 6.75f,
            6.25f, 5.5f, 5f, 4.25f, 3.75f, 3f, 2.5f, 1.75f, 1.25f, 0.5f
        };

        /// <summary>
        /// One set of fonts for a single point size, plus the measured sizes of the 80-M, 82-M and
        /// single-M strings.
        /// </summary>
        public struct FontInfo
        {
            public Font regFont;
            public Font boldFont;
            public Font msgLabelFont;
            public Font underlineFont;
            public Font funkKeysFont;
            /// <summary>
            /// Measured with regFont only, even though bold and underline fonts exist at the same
            /// size.
            /// </summary>
            public Size stringSize;
            public Size stringSize82;
            public Size oneCharSize;
        }

        /// <summary>
        /// This builds a FontInfo for each size in fontTable, measures the sample strings, and then
        /// checks that a font whose name starts with DRADEREX01 is installed. It returns false after
        /// showing the missing-font message if any measurement fails or that font is not found. On
        /// success it fills arrFontInfo, draderexFont and draderexFontCharSize.
        /// </summary>
        public static bool BuildFonts(string baseFixedFontName, string basePropFontName)
        {
            Label tempLabel = null;
            DRADEREXStringMeasurement draderexStringMeasure = null;
            bool bDRADEREXFontFound = false;
            string DraderexMissingFontMsg = "The DRADEREX font is not available. Please reboot your workstation. If that does not correct " +
                                       "the problem please contact DRADEREX for assistance.";
            draderexStringMeasure = new DRADEREXStringMeasurement();
            tempLabel = new Label();

            try
            {
                int i;
                // Index i of this array always matches fontTable[i] until BuildPanelSizesTable
                // compacts it.
                arrFontInfo = new FontInfo[fontTable.Length];
                // PadLeft on the empty starting value yields 80 'M's. On a repeat call the string
                // is already 80 long and stays unchanged.
                eightyCols = eightyCols.PadLeft(80, 'M');
                eightyTwoCols = eightyTwoCols.PadLeft(82, 'M');
                for (i = 0; i <= fontTable.Length - 1; i++)
                {
                    // The fixed-pitch name is used for the bold, regular and underline fonts, and
                    // the proportional name for the message-label and function-key fonts. The
                    // trailing 0 is the GDI character set argument.
                    arrFontInfo[i].boldFont = new Font(baseFixedFontName, fontTable[i], FontStyle.Bold, GraphicsUnit.Point, 0);
                    arrFontInfo[i].regFont = new Font(baseFixedFontName, fontTable[i], FontStyle.Regular, GraphicsUnit.Point, 0);
                    arrFontInfo[i].underlineFont = new Font(baseFixedFontName, fontTable[i], FontStyle.Underline, GraphicsUnit.Point, 0);
                    arrFontInfo[i].msgLabelFont = new Font(basePropFontName, fontTable[i], FontStyle.Regular, GraphicsUnit.Point, 0);
                    arrFontInfo[i].funkKeysFont = new Font(basePropFontName, fontTable[i], FontStyle.Regular, GraphicsUnit.Point, 0);
                    // use the tempLabel to set the fonts
                    tempLabel.Font = arrFontInfo[i].regFont;
                    // The measurer takes its font from the attached label, so the label's Font
                    // must be set before each Measure call.
                    draderexStringMeasure.Control = tempLabel;
                    try
                    {
                        arrFontInfo[i].stringSize = draderexStringMeasure.Measure(eightyCols); // find the size of this string
                        arrFontInfo[i].stringSize82 = draderexStringMeasure.Measure(eightyTwoCols); // find the size of this string
                        arrFontInfo[i].oneCharSize = draderexStringMeasure.Measure("M");
                    }
                    catch (Exception)
                    {
                        MessageBox.Show(DraderexMissingFontMsg, "Missing Font!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        // Returning here leaves arrFontInfo only partly filled, with later entries
                        // still holding default values.
                        return false;
                    }
                }
                // The installed-font check runs only after every size has been built and measured.
                foreach (FontFamily fontFamily in FontFamily.Families)
                {
                    // The check is done against the upper-cased name with an ordinal prefix
                    // comparison, so any family name that starts with DRADEREX01 in any letter case
                    // is accepted.
                    if (fontFamily.Name.ToUpper().StartsWith("DRADEREX01", StringComparison.Ordinal)) bDRADEREXFontFound = true;
                }
                if (!bDRADEREXFontFound)
                {
                    MessageBox.Show(DraderexMissingFontMsg, "Missing Font!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
                // This font is created by its fixed name at 9.75 point; its "M" height later
                // serves as the divisor for every height ratio.
                draderexFont = new Font("DRADEREX01", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
                // The label stays attached to the measurer, so the next Measure uses the DRADEREX01
                // font.
                tempLabel.Font = draderexFont;

                try
                {
                    draderexFontCharSize = draderexStringMeasure.Measure("M");
                }
                catch (Exception)
                {
                    MessageBox.Show(DraderexMissingFontMsg, "Missing Font!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
                return true;
            }
            catch (Exception)
            {
                MessageBox.Show(DraderexMissingFontMsg, "Missing Font!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return false;
            }
            finally
            {
                // The label and the measurer are disposed on every exit path. The Font objects
                // stay alive because arrFontInfo and draderexFont still hold them.
                if (tempLabel != null) tempLabel.Dispose();
                if (draderexStringMeasure != null) draderexStringMeasure.Dispose();
            }
        }

        /// <summary>
        /// Stays null until BuildPanelSizesTable assigns it. It is assigned before that method's
        /// loop, so an exception inside the loop leaves a non-null partial table that
        /// GetBestPanelSize will not rebuild.
        /// </summary>
        private static PanelSizes mPanelSizeTable = null;

        private static PanelSizes PanelSizeTable
        {
            get
            {
                return mPanelSizeTable;
            }
        }

        /// <summary>
        /// A typed wrapper over CollectionBase's InnerList; entries keep the order in which Create
        /// appends them, and Item casts them back to PanelSize.
        /// </summary>
        public class PanelSizes : CollectionBase
        {
            public PanelSize Create(int PanelWidth, int PanelHeight, int FontIndex)
            {
                try
                {
                    PanelSize NewPanelSize = new PanelSize();
                    NewPanelSize.PanelWidth = PanelWidth;
                    NewPanelSize.PanelHeight = PanelHeight;
                    NewPanelSize.FontIndex = FontIndex;
                    InnerList.Add(NewPanelSize);
                }
                catch (Exception ex)
                {
                    GarreFenDlg.ShowError("An exception occurred in FormSizes.Create.", ex);
                }
                return null;
            }

            /// <summary>
            /// An index outside 0 to Count-1 throws from the underlying ArrayList.
            /// </summary>
            public PanelSize Item(int index)
            {
                return (PanelSize)InnerList[index];
            }
        }

        /// <summary>
        /// A width and height pair plus the index of the FontInfo it was computed from.
        /// </summary>
        public class PanelSize
        {
            private int mPanelWidth;
            private int mPanelHeight;
            private int mFontIndex;

            public int PanelWidth
            {
                get
                {
                    return mPanelWidth;
                }
                set
                {
                    mPanelWidth = value;
                }
            }

            public int PanelHeight
            {
                get
                {
                    return mPanelHeight;
                }
                set
                {
                    mPanelHeight = value;
                }
            }

            /// <summary>
            /// A new Size is built on each read, so changing the returned value does not change the
            /// stored width or height.
            /// </summary>
            public Size Size
            {
                get
                {
                    return new Size(mPanelWidth, mPanelHeight);
                }
            }

            public int FontIndex
            {
                get
                {
                    return mFontIndex;
                }
                set
                {
                    mFontIndex = value;
                }
            }
        }

        /// <summary>
        /// Fills mPanelSizeTable with one entry per arrFontInfo element. If any height rounds to
        /// zero, it removes those entries and rebuilds arrFontInfo to match. Any exception is
        /// reported through GarreFenDlg.ShowError and not rethrown.
        /// </summary>
        public static void BuildPanelSizesTable()
        {
            bool FontSizesAreZero = false;

            try
            {
                double dblDpiDiff = cUtils.GetDpiDiff();
                int NewPanelWidth;
                // Fixed multiplier that turns the per-size height adjustment into a panel height.
                int NetPanelWidth = 464;
                int HtAdj;
                int i;
                double dblHeightRatio;
                double dblHeightAdj;

                mPanelSizeTable = new PanelSizes();
                for (i = 0; i <= arrFontInfo.Length - 1; i++)
                {
                    // Math.Round uses banker's rounding, so a width of 700 plus a difference of
                    // 0.5 gives 700.5, which rounds to 700. An out-of-range value makes the
                    // checked cast throw, which reaches the outer catch.
                    NewPanelWidth = checked((int)Math.Round(arrFontInfo[i].stringSize82.Width + dblDpiDiff));
                    // This is the height of one "M" at this table size divided by its height in
                    // the DRADEREX01 font at 9.75pt. For example, 30 / 15 gives 2.0.
                    dblHeightRatio = (double)arrFontInfo[i].oneCharSize.Height / (double)draderexFontCharSize.Height;
                    // Worked example: a ratio of 2.0 and a DPI difference of 0.25 give 0.5, and
                    // 464 * 0.5 makes a height of 232. A DPI difference of 0 makes every height 0,
                    // so every entry is removed below and arrFontInfo ends up empty.
                    dblHeightAdj = dblHeightRatio * dblDpiDiff;
                    try
                    {
                        // Math.Round turns a value between -0.5 and 0.5 into zero. If
                        // draderexFontCharSize.Height is 0, the ratio becomes infinity or NaN, and
                        // the checked cast throws. Both cases end with HtAdj set to 0, which marks
                        // the entry for removal below.
                        HtAdj = checked((int)Math.Round(NetPanelWidth * dblHeightAdj));
                    }
                    catch (Exception)
                    {
                        HtAdj = 0;
                    }
                    if (HtAdj == 0) FontSizesAreZero = true;
                    // FontIndex i ties the entry to arrFontInfo[i] as it was before any
                    // compaction.
                    mPanelSizeTable.Create(NewPanelWidth, HtAdj, i);
                }
                if (FontSizesAreZero)     // an error occurred on one of the calculations; remove the null entries and reset the array
                {
                    // Trace with heights 300, 0 and 280. Entry 0 is kept and copied to slot 0.
                    // Entry 1 is removed, so 280 shifts into slot 1. It then copies arrFontInfo[2]
                    // into slot 1 and gets FontIndex 1, and the loop stops with Count 2.
                    FontInfo[] arrTempFonts = new FontInfo[arrFontInfo.Length];
                    i = 0;
                    do
                    {
                        // i is not advanced after RemoveAt, because the next entry has shifted
                        // into slot i.
                        if (mPanelSizeTable.Item(i).PanelHeight == 0)
                        {
                            mPanelSizeTable.RemoveAt(i);
                        }
                        else
                        {
                            arrTempFonts[i] = arrFontInfo[mPanelSizeTable.Item(i).FontIndex];
                            mPanelSizeTable.Item(i).FontIndex = i;
                            i = i + 1;
                        }
                    } while (i < mPanelSizeTable.Count);
                    arrFontInfo = arrTempFonts;
                    // Trims the unused tail slots so the array length equals the number of entries
                    // left in the table.
                    Array.Resize(ref arrFontInfo, mPanelSizeTable.Count);
                }
            }
            catch (Exception ex)
            {
                GarreFenDlg.ShowError("An error occurred in BuildFormSizesTable.", ex);
            }
        }

        /// <summary>
        /// Walks the table in order and returns the first entry that fits inside the given client
        /// width and height. If none fits, it returns the last entry, or null when the table is
        /// empty. It also returns null after showing an error when the table could not be created.
        /// </summary>
        public static PanelSize GetBestPanelSize(int CurrentClientSizeWidth, int CurrentClientSizeHeight)
        {
            try
            {
                // The table is built on first use. This depends on BuildFonts having already
                // filled arrFontInfo and draderexFontCharSize.
                if (PanelSizeTable == null) BuildPanelSizesTable();
                PanelSize fittingPanelSize = null;
                foreach (PanelSize panelSize in PanelSizeTable)
                {
                    fittingPanelSize = panelSize;
                    // Equal sizes count as fitting; only a larger width or a larger height rejects
                    // an entry.
                    if (!(fittingPanelSize.PanelWidth > CurrentClientSizeWidth || fittingPanelSize.PanelHeight > CurrentClientSizeHeight))   // the first panel that fits within the client area
                    {
                        break;
                    }
                }
                return fittingPanelSize;
            }
            catch (Exception ex)
            {
                GarreFenDlg.ShowError("An error occurred in GetBestFormSize.", ex);
            }
            return null;
        }
    }

}

// The client uses this class as Draderex.Utils.TreeNodeTag, so it stands in that namespace.
namespace Draderex.Utils
{
    /// <summary>
    /// Six properties with plain get and set accessors and no checks; unset values keep the field
    /// defaults of 0, null and false.
    /// </summary>
    public class TreeNodeTag
    {
        private int mLevelID;
        private string mModDescription;
        private string mMenuOption;
        private string mImageName;
        private bool mNodeDisabled;
        private string mButtonText;

        public int LevelID
        {
            get
            {
                return mLevelID;
            }
            set
            {
                mLevelID = value;
            }
        }

        public string ModDescription
        {
            get
            {
                return mModDescription;
            }
            set
            {
                mModDescription = value;
            }
        }

        public string MenuOption
        {
            get
            {
                return mMenuOption;
            }
            set
            {
                mMenuOption = value;
            }
        }

        public string ImageName
        {
            get
            {
                return mImageName;
            }
            set
            {
                mImageName = value;
            }
        }

        public bool NodeDisabled
        {
            get
            {
                return mNodeDisabled;
            }
            set
            {
                mNodeDisabled = value;
            }
        }

        public string ButtonText
        {
            get
            {
                return mButtonText;
            }
            set
            {
                mButtonText = value;
            }
        }
    }
}
