// Stand-in for the Sentry spell-checker COM server (Interop.SentryASC.SpellChecker,
// SpellCheckerClass): a plain checker over lexicons that are word lists (one word a line). A
// session opens lexicons; CheckString reports the next word of a text found in none of them;
// Suggest lists lexicon words close to a word; AddToLex adds a word to a user lexicon file. The
// engine works only after SetKey accepted the licence key, and this stand-in accepts none: no
// key is made, so SetKey refuses, as every other call does before it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Interop.SentryASC
{
    public interface SpellChecker
    {
        int SetKey(int key);

        short OpenSession();

        void CloseSession(short sid);

        short GetSid();

        void GetMainLexFiles(ref object files);

        void GetMainLexPath(ref object path);

        void GetSelUserLexFile(ref object file);

        void GetUserLexPath(ref object path);

        short OpenLex(short sid, string fileName, int size);

        void CloseLex(short sid, short lexId);

        short GetLexId(string fileName);

        short AddToLex(short sid, short lexId, string word, short action, object otherWord);

        int CheckString(short sid, string text, ref object position, ref object badWord, ref object type);

        short Suggest(short sid, string word, short depth, ref object suggestions, ref object scores, short count);

        int ReplaceStringWord(short sid, ref object text, int length, int position, string word);
    }

    public class SpellCheckerClass : SpellChecker
    {
        // Bit of a CheckString result: the whole text was checked.
        public const int Complete = 0x40;

        // Bit of a CheckString result: the word at the position is not in any lexicon.
        public const int MisspelledWord = 0x01;

        private readonly Dictionary<short, string> _lexFiles = new Dictionary<short, string>();
        private readonly Dictionary<short, HashSet<string>> _lexicons = new Dictionary<short, HashSet<string>>();
        private bool _licensed;
        private short _sid;
        private short _nextLex = 1;

        // The folder of the main lexicons (main.tlx, a word a line) and of the user lexicon.
        public static string LexiconFolder { get; set; } = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lexicons");

        // The licence key of the engine. No key is made for it, so every key is refused.
        public int SetKey(int key)
        {
            _licensed = false;
            throw new UnauthorizedAccessException("Sentry spell checker: the licence key " + key + " was refused.");
        }

        public short OpenSession()
        {
            CheckLicensed();
            return _sid = 1;
        }

        public void CloseSession(short sid)
        {
            _lexicons.Clear();
            _lexFiles.Clear();
            _sid = 0;
        }

        public short GetSid()
        {
            return _sid;
        }

        public void GetMainLexFiles(ref object files)
        {
            files = "main.tlx";
        }

        public void GetMainLexPath(ref object path)
        {
            path = LexiconFolder;
        }

        public void GetSelUserLexFile(ref object file)
        {
            file = "userdic.tlx";
        }

        public void GetUserLexPath(ref object path)
        {
            path = LexiconFolder;
        }

        // Loads a word list (a missing file is an empty lexicon); returns its id.
        public short OpenLex(short sid, string fileName, int size)
        {
            CheckLicensed();
            short id = _nextLex++;
            var words = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            if (File.Exists(fileName))
                foreach (string line in File.ReadAllLines(fileName))
                    if (line.Trim().Length > 0)
                        words.Add(line.Trim());
            _lexicons[id] = words;
            _lexFiles[id] = fileName;
            return id;
        }

        public void CloseLex(short sid, short lexId)
        {
            _lexicons.Remove(lexId);
            _lexFiles.Remove(lexId);
        }

        public short GetLexId(string fileName)
        {
            foreach (KeyValuePair<short, string> lex in _lexFiles)
                if (string.Equals(Path.GetFileName(lex.Value), Path.GetFileName(fileName), StringComparison.OrdinalIgnoreCase))
                    return lex.Key;
            return -1;
        }

        // Adds a word to an open lexicon and its file.
        public short AddToLex(short sid, short lexId, string word, short action, object otherWord)
        {
            CheckLicensed();
            string file;
            if (!_lexFiles.TryGetValue(lexId, out file))
                file = Path.Combine(LexiconFolder, "userdic.tlx");
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            File.AppendAllText(file, word + Environment.NewLine);
            HashSet<string> words;
            if (_lexicons.TryGetValue(lexId, out words))
                words.Add(word);
            return 0;
        }

        // From position (a number, or null for the start) on, finds the next word in no lexicon:
        // position and badWord tell it. Returns Complete when there is none left.
        public int CheckString(short sid, string text, ref object position, ref object badWord, ref object type)
        {
            CheckLicensed();
            int start = position == null ? 0 : Convert.ToInt32(position);
            int i = Math.Max(0, start);
            while (i < text.Length)
            {
                if (!char.IsLetter(text[i]))
                {
                    i++;
                    continue;
                }
                int end = i;
                while (end < text.Length && (char.IsLetter(text[end]) || text[end] == '\''))
                    end++;
                string word = text.Substring(i, end - i);
                if (!Known(word))
                {
                    position = i;
                    badWord = word;
                    type = MisspelledWord;
                    return MisspelledWord;
                }
                i = end;
            }
            position = text.Length;
            return Complete;
        }

        // Up to count lexicon words closest to the word (fewest letters changed).
        public short Suggest(short sid, string word, short depth, ref object suggestions, ref object scores, short count)
        {
            CheckLicensed();
            List<string> close = _lexicons.Values.SelectMany(w => w)
                .Select(w => new { Word = w, Distance = Distance(word.ToLowerInvariant(), w.ToLowerInvariant()) })
                .Where(w => w.Distance <= Math.Max(1, word.Length / 3))
                .OrderBy(w => w.Distance).ThenBy(w => w.Word)
                .Take(count).Select(w => w.Word).ToList();
            var found = new object[count];
            var weights = new object[count];
            for (int i = 0; i < close.Count; i++)
            {
                found[i] = close[i];
                weights[i] = (short)(100 - 10 * i);
            }
            for (int i = close.Count; i < count; i++)
                found[i] = "";
            suggestions = found;
            scores = weights;
            return (short)close.Count;
        }

        // Replaces the word at position in the text by another.
        public int ReplaceStringWord(short sid, ref object text, int length, int position, string word)
        {
            CheckLicensed();
            string s = (string)text;
            int end = position;
            while (end < s.Length && (char.IsLetter(s[end]) || s[end] == '\''))
                end++;
            text = s.Substring(0, position) + word + s.Substring(end);
            return 0;
        }

        private bool Known(string word)
        {
            return _lexicons.Values.Any(words => words.Contains(word));
        }

        private void CheckLicensed()
        {
            if (!_licensed)
                throw new UnauthorizedAccessException("Sentry spell checker: no licence key has been accepted.");
        }

        private static int Distance(string a, string b)
        {
            var d = new int[a.Length + 1, b.Length + 1];
            for (int i = 0; i <= a.Length; i++)
                d[i, 0] = i;
            for (int j = 0; j <= b.Length; j++)
                d[0, j] = j;
            for (int i = 1; i <= a.Length; i++)
                for (int j = 1; j <= b.Length; j++)
                    d[i, j] = Math.Min(Math.Min(d[i - 1, j] + 1, d[i, j - 1] + 1), d[i - 1, j - 1] + (a[i - 1] == b[j - 1] ? 0 : 1));
            return d[a.Length, b.Length];
        }
    }
}
