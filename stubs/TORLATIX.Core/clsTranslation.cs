// Stand-in for TORLATIX.Core.clsTranslation: the user-interface translation of the maker's programs.
// Reads <dir>/<name>_<LANG>.txt (UTF-8), one "Form.Control=Text" line each ('#' starts a comment,
// "\n" in a text is a line break) and sets the Text of each named control.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace TORLATIX.Core
{
    public class clsTranslation
    {
        public enum enmLanguages { EN, GE, FR, IT }

        private readonly string m_dir;
        private readonly string m_name;
        private enmLanguages m_language = enmLanguages.EN;
        private Dictionary<string, string> m_texts = new Dictionary<string, string>();

        public clsTranslation(string dir, string name)
        {
            m_dir = dir;
            m_name = name;
            SetCurrentLanguage(enmLanguages.EN);
        }

        public enmLanguages CurrentLanguage { get { return m_language; } }

        /// <summary>
        /// Maps a language name of the settings (ENGLISH, GERMAN, SUISSE_GE, SUISSE_FR, ...) to the
        /// language; the part after the last '_' counts; an unknown name gives English.
        /// </summary>
        public enmLanguages WinCanName2EnmLanguages(string name)
        {
            string n = (name ?? "").Trim().ToUpperInvariant();
            int i = n.LastIndexOf('_');
            if (i >= 0) n = n.Substring(i + 1);
            if (n.StartsWith("GE") || n.StartsWith("DE")) return enmLanguages.GE;
            if (n.StartsWith("FR")) return enmLanguages.FR;
            if (n.StartsWith("IT")) return enmLanguages.IT;
            return enmLanguages.EN;
        }

        /// <summary>Loads the texts of the language; a missing file leaves the texts as they are.</summary>
        public void SetCurrentLanguage(enmLanguages language)
        {
            m_language = language;
            m_texts = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            string file = Path.Combine(m_dir, m_name + "_" + language.ToString() + ".txt");
            if (!File.Exists(file)) return;
            foreach (string line in File.ReadAllLines(file, Encoding.UTF8))
            {
                if (line.Length == 0 || line.StartsWith("#")) continue;
                int eq = line.IndexOf('=');
                if (eq <= 0) continue;
                m_texts[line.Substring(0, eq).Trim()] = line.Substring(eq + 1).Replace("\\n", "\n");
            }
        }

        /// <summary>The text under the key, or null.</summary>
        public string GetText(string key)
        {
            string s;
            return m_texts.TryGetValue(key, out s) ? s : null;
        }

        /// <summary>Translates the control and every control it holds, keyed "Form.Control".</summary>
        public void Translate(Control ctl)
        {
            Control top = ctl.FindForm() ?? ctl;
            TranslateTree(top.Name, ctl, ctl == top);
        }

        private void TranslateTree(string formName, Control ctl, bool isForm)
        {
            string s = GetText(isForm ? formName : formName + "." + ctl.Name);
            if (s != null) ctl.Text = s;
            foreach (Control child in ctl.Controls)
                TranslateTree(formName, child, false);
        }
    }
}
