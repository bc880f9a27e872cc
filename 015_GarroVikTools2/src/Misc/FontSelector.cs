/*
 * Shows a modal font picker and returns a 12-point Font for the chosen name, or null. ShowDialog
 * builds a form with three tabs: a fixed list of common names, every installed family, and a text
 * box that can also be filled by loading a font file. Picking in either list copies the name into
 * that text box, and only the text box is read when the form closes with OK. Fonts loaded from
 * files go into this instance's private collection, which both IsFontInstalled and the final Font
 * creation consult. Sample wraps the whole round trip and returns just the name.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;
using System.Drawing.Text;
using System.Runtime.InteropServices;

namespace GarroVik.Tools2.Misc
{
    public class FontSelector
    {
        /// <summary>
        /// Returns the chosen font's name, or an empty string when the dialog is cancelled or the
        /// name is rejected; fontName only preselects the entry. Each call uses a new selector, so
        /// fonts loaded from files in an earlier call are not known here.
        /// </summary>
        public static string Sample(string fontName = "Tahoma")
        {
           
            var selector = new FontSelector();
            string fName = "";
            var selectedFont = selector.ShowDialog(fontName);
            if (selectedFont != null)
            {
                fName = selectedFont.Name;
            }
            return fName;
        }

        /// <summary>
        /// System font families; they fill the all-fonts tab and are searched when preselecting and
        /// when checking the typed name.
        /// </summary>
        private readonly InstalledFontCollection installedFonts = new InstalledFontCollection();
        /// <summary>
        /// Families added from files by LoadFontFromFile; they belong to this instance only.
        /// </summary>
        private PrivateFontCollection privateFonts = new PrivateFontCollection();

        /// <summary>
        /// Returns null on cancel, on an empty or whitespace-only name, on a name found in neither
        /// collection, or when creating the font throws; the last two cases also show a message
        /// box.
        /// </summary>
        public Font ShowDialog(string defaultFontName = null, IWin32Window owner = null)
        {

            using (Form fontForm = new Form())
            {
                fontForm.Text = "Font auswählen";
                fontForm.ClientSize = new Size(400, 300);
                fontForm.FormBorderStyle = FormBorderStyle.FixedDialog;
                fontForm.StartPosition = FormStartPosition.CenterScreen;
                fontForm.MinimizeBox = false;
                fontForm.MaximizeBox = false;

                // TabControl
                TabControl tabControl = new TabControl { Dock = DockStyle.Fill };

                // Tabs
                TabPage standardTab = new TabPage("Standardfonts");
                TabPage allFontsTab = new TabPage("Alle Fonts");
                TabPage customTab = new TabPage("Benutzerdefiniert");

                // Standard-Fonts ListBox
                ListBox lstStandardFonts = new ListBox { Dock = DockStyle.Fill, Sorted = true };
                lstStandardFonts.Items.AddRange(standardFonts);
                standardTab.Controls.Add(lstStandardFonts);

                // Alle Fonts ListBox
                ListBox lstAllFonts = new ListBox { Dock = DockStyle.Fill, Sorted = true };
                // Only family names are listed; the Font itself is made later from the text box.
                lstAllFonts.Items.AddRange(installedFonts.Families.Select(f => f.Name).ToArray());
                allFontsTab.Controls.Add(lstAllFonts);

                // Benutzerdefiniert Tab
                Label lblCustom = new Label { Text = "Fontname:", Top = 20, Left = 20 };
                TextBox txtFontName = new TextBox { Top = 40, Left = 20, Width = 340 };
                Button btnLoadFile = new Button { Text = "Aus Datei laden...", Top = 70, Left = 20, Width = 120 };

                customTab.Controls.AddRange(new Control[] { lblCustom, txtFontName, btnLoadFile });

                tabControl.TabPages.AddRange(new[] { standardTab, allFontsTab, customTab });
                fontForm.Controls.Add(tabControl);

                // OK und Abbrechen Buttons
                Button btnOk = new Button
                {
                    Text = "OK",
                    DialogResult = DialogResult.OK,
                    Anchor = AnchorStyles.Bottom | AnchorStyles.Right,
                    Top = fontForm.ClientSize.Height - 35,
                    Left = fontForm.ClientSize.Width - 115
                };

                Button btnCancel = new Button
                {
                    Text = "Abbrechen",
                    DialogResult = DialogResult.Cancel,
                    Anchor = AnchorStyles.Bottom | AnchorStyles.Right,
                    Top = fontForm.ClientSize.Height - 35,
                    Left = fontForm.ClientSize.Width - 215
                };

                fontForm.Controls.AddRange(new Control[] { btnOk, btnCancel });
                // Puts the filled tab control behind the OK and Cancel buttons, which sit over its
                // lower right corner, so they stay visible and clickable.
                tabControl.SendToBack();
                // Enter and Escape close the form as OK and Cancel through these buttons'
                // DialogResult values.
                fontForm.AcceptButton = btnOk;
                fontForm.CancelButton = btnCancel;

                // Event-Handler
                lstStandardFonts.SelectedIndexChanged += (s, e) =>
                {
                    // Both list handlers only copy the selected name into the text box; setting
                    // SelectedItem during preselection fires them too.
                    if (lstStandardFonts.SelectedItem != null)
                        txtFontName.Text = lstStandardFonts.SelectedItem.ToString();
                };

                lstAllFonts.SelectedIndexChanged += (s, e) =>
                {
                    if (lstAllFonts.SelectedItem != null)
                        txtFontName.Text = lstAllFonts.SelectedItem.ToString();
                };

                // Loading a file fills the text box with the family name and adds the family to
                // privateFonts; the 12-point font made here is used only for its name. Errors from
                // LoadFontFromFile arrive wrapped and are shown, leaving the text box unchanged.
                btnLoadFile.Click += (s, e) =>
                {
                    using (OpenFileDialog ofd = new OpenFileDialog())
                    {
                        ofd.Filter = "Font-Dateien (*.ttf,*.otf)|*.ttf;*.otf|Alle Dateien (*.*)|*.*";
                        if (ofd.ShowDialog() == DialogResult.OK)
                        {
                            try
                            {
                                var loadedFont = LoadFontFromFile(ofd.FileName, 12);
                                if (loadedFont != null)
                                {
                                    txtFontName.Text = loadedFont.Name;
                                    MessageBox.Show($"Font '{loadedFont.Name}' erfolgreich geladen!", "Erfolg", MessageBoxButtons.OK, MessageBoxIcon.Information);
                                }
                            }
                            catch (Exception ex)
                            {
                                MessageBox.Show($"Fehler beim Laden des Fonts: {ex.Message}", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                    }
                };

                // Standardfont auswählen falls angegeben
                if (!string.IsNullOrEmpty(defaultFontName))
                {
                    // The default always fills the text box, and the tab shown depends on where
                    // the name is found; matching here is case-sensitive, unlike IsFontInstalled,
                    // so "arial" opens the custom tab.
                    txtFontName.Text = defaultFontName;
                    if (standardFonts.Contains(defaultFontName))
                    {
                        tabControl.SelectedTab = standardTab;
                        lstStandardFonts.SelectedItem = defaultFontName;
                    }
                    else if (installedFonts.Families.Any(f => f.Name.Equals(defaultFontName)))
                    {
                        tabControl.SelectedTab = allFontsTab;
                        lstAllFonts.SelectedItem = defaultFontName;
                    }
                    else
                    {
                        tabControl.SelectedTab = customTab;
                    }
                }

                // Dialog anzeigen
                if (fontForm.ShowDialog(owner) == DialogResult.OK)
                {
                    // The trimmed text box content decides the result, whichever tab is open.
                    string fontName = txtFontName.Text.Trim();
                    if (!string.IsNullOrEmpty(fontName))
                    {
                        if (IsFontInstalled(fontName))
                        {
                            try
                            {
                                // A family loaded from a file is taken from the private collection
                                // by case-insensitive name; otherwise the Font constructor
                                // resolves the name through the system fonts.
                                FontFamily privateFamily = privateFonts.Families.FirstOrDefault(f => f.Name.Equals(fontName, StringComparison.OrdinalIgnoreCase));
                                if (privateFamily != null)
                                    return new Font(privateFamily, 12);
                                return new Font(fontName, 12);
                            }
                            catch
                            {
                                MessageBox.Show("Der ausgewählte Font konnte nicht geladen werden.", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                        else
                        {
                            MessageBox.Show("Der ausgewählte Font ist nicht installiert.", "Warnung", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Case-insensitive match against installed and file-loaded families, so "arial" passes
        /// when Arial is installed.
        /// </summary>
        public bool IsFontInstalled(string fontName)
        {
            return installedFonts.Families.Any(f => f.Name.Equals(fontName, StringComparison.OrdinalIgnoreCase)) ||
                   privateFonts.Families.Any(f => f.Name.Equals(fontName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Reads the whole file, copies it to unmanaged memory and adds it to privateFonts, then
        /// returns a Font of the given size for the family this call added. Any exception is
        /// rethrown wrapped with a German message; null is returned only if the collection holds no
        /// family.
        /// </summary>
        public Font LoadFontFromFile(string filePath, float size)
        {
            try
            {
                // Font aus Datei laden
                byte[] fontData = System.IO.File.ReadAllBytes(filePath);

                // Font Memory allokieren
                IntPtr fontPtr = Marshal.AllocCoTaskMem(fontData.Length);
                Marshal.Copy(fontData, 0, fontPtr, fontData.Length);

                // The families loaded before, to tell the one this file adds.
                string[] knownFamilies = privateFonts.Families.Select(f => f.Name).ToArray();

                // Font zu Collection hinzufügen
                // The memory is not freed: the collection and the fonts made from it read it as
                // long as they are used.
                privateFonts.AddMemoryFont(fontPtr, fontData.Length);

                // The family this file added; a file whose family was loaded before adds none,
                // and then the collection's first family is returned.
                FontFamily loadedFamily = privateFonts.Families.FirstOrDefault(f => !knownFamilies.Contains(f.Name)) ?? privateFonts.Families.FirstOrDefault();
                if (loadedFamily != null)
                {
                    return new Font(loadedFamily, size);
                }
            }
            catch (Exception ex)
            {
                throw new Exception($"Fehler beim Laden des Fonts: {ex.Message}", ex);
            }

            return null;
        }

        /// <summary>
        /// Names for the first tab, listed whether or not they are installed; a pick from here is
        /// still rejected on OK unless IsFontInstalled finds it.
        /// </summary>
        private readonly string[] standardFonts = new[]
        {
            "Arial", "Calibri", "Times New Roman", "Courier New",
            "Verdana", "Tahoma", "Segoe UI", "Microsoft Sans Serif", "Consolas"
        };
    }
}
