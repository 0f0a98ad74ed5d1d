/*
 * Runs a console shiritori word-chain game in hiragana between the user and the computer, backed
 * by a dictionary file kept beside the executable, and can also export that dictionary to a
 * word,description file or merge such a file into it. Start picks the mode from the first
 * argument. A game loads the dictionary into dic, alternates UserInput and CompOutput until one
 * returns false, and then saves. Both sides' words pass through CheckWord, which moves known words
 * from dic into useddic with raised priority or learns new ones with a user-given description, so
 * the saved file grows and reorders across games. SwitchChar folds small, voiced and semi-voiced
 * kana onto their plain forms so that chains such as ば→は are accepted.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Runtime.Serialization;
using System.Runtime.InteropServices;
using System.Threading;

namespace ShiritoriGame
{
    /// CLASS/// Program - メインクラス ///
    class Program
    {
        /// <summary>
        /// Entry point; all work, including choosing the mode from the arguments, is handed to
        /// Shiritori.Start.
        /// </summary>
        static void Main(string[] args)
        {
            Shiritori.Start(args);
        }
    }

    /// CLASS/// Shiritori - しりとりゲームクラス ///
    class Shiritori
    {
        // デフォルトの基準ひらがな
        private const string Hira1 = "あいうえおかきくけこさしすせそたちつてとなにぬねのはひふへほまみむめもやゆよらりるれろわをんー";
        // 拗音系、促音ひらがな
        private const string Hira2 = "ぁぃぅぇぉがぎぐげござじずぜぞだぢづでどばびぶべぼぱぴぷぺぽゃゅょっ";
        // 辞書ファイル名
        private const string DicName = "Shiritori.dic";

        // 各メンバ変数
        private readonly string dicPath;
        /// <summary>
        /// A single random source is created once in the constructor and used for the computer's
        /// thinking delay and for its random-pick strategy.
        /// </summary>
        private Random r;
        /// <summary>
        /// dic holds dictionary words not yet played in the current game. useddic collects words
        /// played this game, or the imported words during import. SaveDic merges useddic back into
        /// dic before writing.
        /// </summary>
        private List<DicItem> dic, useddic;
        /// <summary>
        /// Counts the computer's turns in the current game; CompOutput lets words ending in ん into
        /// its candidates only once this passes 30.
        /// </summary>
        private int counter;

        /// <summary>
        /// プログラムの開始メソッド
        /// </summary>
        public static void Start(string[] args)
        {
            // The instance is built even when only usage is printed; its dictionary path comes
            // from the executable's directory.
            Shiritori s = new Shiritori(GetAppPath());

            // 引数の解析
            if (args.Length == 0)
            {   // しりとりの開始
                MessageOut("しりとりゲームを始めます, ");
                s.Do();
                MessageInOut(", しりとりゲームを終わります, 何かキーを押してください, ");
            }
            else if (args[0].ToUpper() == "EXP")
            {   // しりとりデータの出力
                MessageOut("しりとりデータを出力します, ");
                s.DicExport();
                MessageInOut(", しりとりデータの出力が終わりました, 何かキーを押してください, ");
            }
            else if (args[0].ToUpper() == "IMP")
            {   // しりとりデータの取り込み
                MessageOut("しりとりデータを取り込みます, ");
                s.DicImport();
                MessageInOut(", しりとりデータの取り込みが終わりました, 何かキーを押してください, ");
            }
            else
            {
                // Any first argument other than EXP or IMP, compared case-insensitively, only
                // prints usage.
                MessageOut("しりとりゲームの開始→引数無し, ");
                MessageOut("しりとりデータの出力→引数に EXP を指定, ");
                MessageOut("しりとりデータの取り込み→引数に IMP を指定, ");
                MessageInOut("何かキーを押してください");
            }
        }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public Shiritori(string appPath)
        {
            // しりとり辞書のパスを取得
            dicPath = Path.Combine(appPath, DicName);
            r = new Random();
        }

        /// <summary>
        /// 実行メソッド
        /// </summary>
        public void Do()
        {
            // 各変数の初期化
            dic = new List<DicItem>();
            // Both lists are replaced for each game, so words used in an earlier run of Do are
            // playable again; only the file written by SaveDic carries state between games.
            useddic = new List<DicItem>();

            // 辞書を読み込み
            LoadDic();

            // 直前の単語
            string CurrentWord = "";
            // Reset so that the 30-turn limit on ん-ending words counts from the start of this
            // game.
            counter = 0;

            // 先攻か後攻か
            bool YOU = ChoiceTurn();

            // Each pass is one turn. YOU flips only after a turn succeeds, so when the loop breaks
            // YOU still names the side that failed.
            while (true)
            {
                if (YOU)
                {   // ユーザの入力
                    if (!UserInput(ref CurrentWord)) break;
                }
                else
                {   // CPUの入力
                    // The computer's turn; false means it had no candidate or played a word that
                    // CheckWord rejected.
                    if (!CompOutput(ref CurrentWord)) break;
                }
                // 先攻後攻反転
                YOU = !YOU;
            }

            // Example: the user goes first and the computer finds no candidate on its first turn;
            // YOU is false at the break, so the computer is declared the loser.
            MessageOut(string.Format("{0}の負けです, ", (YOU ? "あなた" : "わたし")));

            // 辞書ファイルを保存
            SaveDic();
        }


        /// <summary>
        /// 先攻か後攻か入力
        /// </summary>
        public bool ChoiceTurn()
        {
            // The nullable stays unset until a valid answer arrives, so the prompt repeats for
            // anything but 1 or 2.
            bool? YOU = null;
            while (!YOU.HasValue)
            {
                string inp = MessageInOut("先攻と後攻とどちらで始めますか, 先攻=1 後攻=2 ＞");
                int ans;
                // A non-numeric answer leaves ans at 0, which falls through to another prompt.
                Int32.TryParse(inp, out ans);
                if (ans == 1 || ans == 2)
                {
                    YOU = (ans == 1);
                    MessageOut(string.Format("あなたは{0}です, , ", (YOU.Value ? "先攻" : "後攻")));
                }
            }
            return YOU.Value;
        }

        /// <summary>
        /// 引数がQなら中断する
        /// </summary>
        private bool CheckEnd(string inpWord)
        {
            bool f = false;
            // 入力が Q なら終了
            if (inpWord.Length > 0)
            {
                // Any input whose first character is Q or q counts as a request to quit; a
                // hiragana word can never start with Q, so this cannot clash with a real word.
                f = (inpWord.ToUpper()[0] == 'Q');
                if (f)
                {   // 再確認
                    // A second answer starting with Q confirms. An empty line or anything else
                    // resumes, and the caller then rejects the original Q input as non-hiragana
                    // and prompts again.
                    inpWord = MessageInOut("本当にやめますか？　あなたの負けになりますよ, 終了=Q　続行=ANY KEY ＞");
                    if (inpWord.Length == 0)
                        f = false;
                    else
                        f = (inpWord.ToUpper()[0] == 'Q');
                }
            }
            return f;
        }

        /// <summary>
        /// ユーザの入力
        /// </summary>
        private bool UserInput(ref string CurrentWord)
        {
            string inpWord;
            // Re-prompts until the input is well formed and, after the first word, chains onto
            // CurrentWord; the ん, reuse and dictionary rules are applied only afterwards by
            // CheckWord.
            while (true)
            {
                inpWord = MessageInOut("あなた＞");
                if (CheckEnd(inpWord)) return false;

                if (CurrentWord.Length > 0)
                {
                    if (CheckStr(inpWord, CurrentWord))
                        break;
                }
                else
                {   // Qでなくて入力内容チェックが NG なら再度入力
                    if (CheckStr(inpWord))
                        break;
                }
            }

            // If CheckWord fails because the word ends in ん or was already used, the game ends
            // with the user as loser and CurrentWord is left unchanged.
            bool f = CheckWord(inpWord);
            if (f) CurrentWord = inpWord;
            return f;
        }

        /// <summary>
        /// CPUの処理
        /// </summary>
        private bool CompOutput(ref string CurrentWord)
        {
            MessageOut("わたし＞");
            DelayThink();

            counter++;

            bool f = true;
            List<DicItem> lstMatch = new List<DicItem>();
            if (CurrentWord.Length > 0)
            {
                // A temporary DicItem is made only to reuse LastChar, which skips trailing ー; for
                // example こーひー yields ひ.
                DicItem LastWord = new DicItem(CurrentWord, "", 0);
                char c1 = LastWord.LastChar;
                // Candidates may start with the exact last character or with its folded form, e.g.
                // after a word ending in ば, words starting with ば or は qualify.
                char c2 = SwitchChar(c1);
                // カウンターが30以下なら「ん」で終わる単語は除外
                if (counter > 30)
                {
                    lstMatch.AddRange(dic.FindAll(delegate(DicItem d) {
                        return (d.StartChar == c1 || d.StartChar == c2);
                    }));
                }
                else
                {
                    lstMatch.AddRange(dic.FindAll(delegate(DicItem d) {
                        return (d.StartChar == c1 || d.StartChar == c2) && (d.LastChar != 'ん');
                    }));
                }
            }
            else
            {   // CurrentWordが空ならしりとりスタートから
                // On the opening move every dictionary word is a candidate, including ones ending
                // in ん, and this sort reorders dic itself by descending priority.
                dic.Sort(delegate(DicItem x, DicItem y)
                {
                    return y.Priority - x.Priority;
                });
                lstMatch.AddRange(dic);
            }

            // 辞書から単語が見つからなかったら負け
            if (lstMatch.Count == 0)
            {
                MessageOut("降参です, ");
                f = false;
            }
            else
            {
                // Here c1 is the first character of the opponent's word, not its last; strategy
                // case 3 uses it. When the computer opens, c1 is a space.
                char c1, c2;
                if (CurrentWord.Length == 0)
                    c1 = ' ';
                else
                    c1 = CurrentWord[0];
                c2 = SwitchChar(c1);

                // 辞書検索
                // 候補をプライオリティ順に並べて先頭を取得
                // 時刻のミリ秒を7で割った余りで戦法を切り替える

                lstMatch.Sort(delegate(DicItem x, DicItem y) {
                    // Descending priority, so the default pick is the most-played candidate;
                    // List.Sort is not stable, so the order among equal priorities is not fixed.
                    return y.Priority - x.Priority;
                });
                CurrentWord = lstMatch[0].Word;
                string Description = lstMatch[0].Description;

                // The current millisecond modulo 7 chooses the strategy: 0 random, 1 a word that
                // starts and ends with the same character, 3 a word ending with the opponent's
                // first character, 4 the shortest word. Cases 2, 5 and 6 keep the highest-priority
                // pick, as do 1 and 3 when nothing qualifies.
                switch ((DateTime.Now.Millisecond % 7))
                {
                case 0:
                    // ランダム取得
                    int pos = r.Next(lstMatch.Count);
                    CurrentWord = lstMatch[pos].Word;
                    Description = lstMatch[pos].Description;
                    break;
                case 1:
                    // 語頭と語尾が同じ単語を取得
                    foreach (DicItem d in lstMatch)
                    {
                        if (d.LastChar == d.StartChar)
                        {
                            CurrentWord = d.Word;
                            Description = d.Description;
                            break;
                        }
                    }
                    break;
                case 3:
                    // 語尾が相手の単語の先頭文字と同じ単語を取得
                    foreach (DicItem d in lstMatch)
                    {
                        if (d.LastChar == c1 || d.LastChar == c2)
                        {
                            CurrentWord = d.Word;
                            Description = d.Description;
                            break;
                        }
                    }
                    break;
                case 4:
                    // ワードが短い順
                    lstMatch.Sort(delegate(DicItem x, DicItem y)
                    {
                        // Ascending word length; ties again come out in no fixed order.
                        return (x.Word.Length - y.Word.Length);
                    });
                    CurrentWord = lstMatch[0].Word;
                    Description = lstMatch[0].Description;
                    break;
                case 5:
                case 6:
                    // プライオリティ順のまま
                    break;
                }

                // The description is printed through MessageOut, so a ", " inside it becomes a
                // line break.
                MessageOut(string.Format("{0} ({1}), ", CurrentWord, Description));
                // The computer's word goes through the same CheckWord as the user's, so it moves
                // to useddic, and a chosen word ending in ん makes the computer lose.
                f = CheckWord(CurrentWord);
            }
            return f;
        }

        /// <summary>
        /// 文字種の反転
        /// </summary>
        private char SwitchChar(char c)
        {
            // Hira2 and Hira1 are aligned by index: the small vowels and が–ど share positions 0–19
            // with あ–と, so those map directly.
            int i = Shiritori.Hira2.IndexOf(c);
            if (i > -1)
            {   // 文字種の変換[ぁ→あ][っ→つ]
                // Indexes 20–24 (ば–ぼ) and 30–32 (ゃゅょ) shift by five to reach は–ほ and や–よ, while
                // ぱ–ぽ at 25–29 already line up with は–ほ. っ at 33 is sent to 17, つ. Example: ば is
                // at 20, becomes 25, and は is returned.
                if ((i >= 20 && i <= 24) || (i >= 30 && i <= 32))
                {
                    i += 5;
                }
                else if (i == 33)
                    i = 17;
                return Shiritori.Hira1[i];
            }
            else
                return c;
        }

        /// <summary>
        /// 単語をチェックする
        /// </summary>
        private bool CheckStr(string inpWord)
        {
            bool f = true;
            // Used for user input and by the two-argument overload. It prints its own reason and
            // returns false on empty input, a leading ー, or any character found in neither kana
            // table.
            if (inpWord.Length == 0)
            {
                MessageOut("入力してください, ");
                f = false;
            }
            else if (inpWord[0] == 'ー')
            {
                MessageOut(string.Format("その言葉は変です → {0}, ", inpWord));
                f = false;
            }
            else
            {
                // 入力を単語に分解
                for (int i = 0; i < inpWord.Length; i++)
                {
                    // そもそもひらがなだったかチェック
                    if (Hira1.IndexOf(inpWord[i]) == -1)
                    {   // 他文字判定
                        if (Hira2.IndexOf(inpWord[i]) == -1)
                        {
                            MessageOut("入力はひらがなで行ってください, ");
                            f = false;
                            break;
                        }
                    }
                }
            }
            return f;
        }
        private bool CheckStr(string inpWord, string CurrentWord)
        {
            bool f = true;

            // A failed basic check returns early, so inpWord[0] below is only read on non-empty
            // input.
            if (!CheckStr(inpWord))
            {   // チェック NG
                f = false;
                return f;
            }

            // 入力の先頭文字
            char c1 = inpWord[0];
            // 前の単語の最後の文字
            char c2 = '\0';
            // ひらがな最後のひと文字
            for (int i = CurrentWord.Length - 1; i >= 0; i--)
            {
                // ーはうまく扱えないので
                if (CurrentWord[i] != 'ー')
                {
                    // Trailing ー is skipped when finding the previous word's last character, e.g.
                    // after こーひー the next word must begin with ひ.
                    c2 = CurrentWord[i];
                    break;
                }
            }

            // 文字種をそろえて比較
            c1 = SwitchChar(c1);
            // Both sides are folded with SwitchChar, so after a word ending in ぱ an input starting
            // with は or ば is accepted, and after one ending in っ an input starting with つ.
            c2 = SwitchChar(c2);
            if (c1 != c2)
            {
                MessageOut(string.Format("しりとりになっていません {0} → {1}, ", CurrentWord, inpWord));
                f = false;
            }

            return f;
        }

        /// <summary>
        /// 単語の辞書検索
        /// </summary>
        private bool CheckWord(string inpWord)
        {
            bool f = true;
            string Description;
            List<DicItem> d;

            // データを読み上げる
            AquesTalk.PlaySync(inpWord);

            // 同じ単語の検索条件
            Predicate<DicItem> t = delegate(DicItem d2) {
                // Exact string match, so duplicate entries of the same word are found and handled
                // together.
                return d2.Word == inpWord;
            };

            // The ん check comes first, so a word ending in ん loses even if it is new or already
            // used, and it is never recorded.
            if (inpWord[inpWord.Length - 1] == 'ん')
            {
                MessageOut(@"言葉の最後に「ん」が付いています！！, ");
                f = false;
            }
            // 1. 辞書検索
            else if (useddic.FindIndex(t) > -1)
            {   // 単語が使用済み
                MessageOut(string.Format("一度使った言葉を使いました → {0}, ", inpWord));
                f = false;
            }
            // 2. 辞書検索
            else if (dic.FindIndex(t) > -1)
            {   // プラオリ上げる
                // Every matching entry gains one priority point and moves to useddic. This takes
                // it out of play for the rest of the game and makes the computer favour it in
                // later games.
                d = dic.FindAll(t);
                foreach(DicItem d2 in d)
                    d2.Priority += 1;
                useddic.AddRange(d);
                dic.RemoveAll(t);
            }
            else
            {   // 新規登録の為に説明を求める
                // An unknown word is accepted and learned with priority 1 and the typed
                // description; it goes straight to useddic, so it cannot be repeated this game.
                Description = MessageInOut(string.Format("「{0}」は初めての言葉です, 意味または漢字を入力してください, ", inpWord));
                useddic.Add(new DicItem(inpWord, Description, 1));
            }
            return f;
        }

        /// <summary>
        /// わざと一呼吸の入力間隔を開ける
        /// </summary>
        private void DelayThink()
        {
            // Random.Next's upper bound is exclusive, so this prints 2 to 5 dots at 500 ms each, a
            // pause of 1 to 2.5 seconds.
            int sleepTime = r.Next(2, 6);
            for (int i = 0; i < sleepTime; i++)
            {
                Thread.Sleep(500);
                MessageOut("．");
            }
        }

        /// <summary>
        /// 辞書の読み込みメソッド
        /// </summary>
        private void LoadDic()
        {
            // Plain text is the format used by the game, by export and by import.
            LoadDic("TXT");
        }
        private void LoadDic(params string[] AMode)
        {
            if (AMode.Length == 0)
            {
                LoadDic("TXT");
            }
            else
            {
                LoadDic(AMode[0]);
            }
        }
        private void LoadDic(string AMode)
        {
            if (File.Exists(dicPath))
            {
                // Any mode other than BIN is read as text. If the file is absent, nothing is
                // loaded and dic stays as the caller left it, which is empty on every path here.
                AMode = AMode.ToUpper();
                switch (AMode)
                {
                case "BIN":
                    using (FileStream fi = new FileStream(dicPath, FileMode.Open, FileAccess.Read))
                    using (BinaryReader br = new BinaryReader(fi, Encoding.UTF8))
                    {
                        // Binary layout: an Int32 count, then for each entry the word and
                        // description as length-prefixed UTF-8 strings and an Int32 priority,
                        // matching SaveDic's BIN branch.
                        int count = br.ReadInt32();
                        // The binary path replaces dic, while the text path below appends to it.
                        dic = new List<DicItem>();
                        for (int i = 0; i < count; i++)
                        {
                            DicItem item = new DicItem();
                            item.Word = br.ReadString();
                            item.Description = br.ReadString();
                            item.Priority = br.ReadInt32();
                            dic.Add(item);
                        }
                    }
                    break;
                default:
                    // The text format is one "word,description,priority" line per entry, in the
                    // system default encoding. The DicItem(string) constructor throws on any line
                    // that has fewer than three fields.
                    string[] lstCSV = File.ReadAllLines(dicPath, System.Text.Encoding.Default);
                    foreach (string item in lstCSV)
                        dic.Add(new DicItem(item));
                    break;
                }
            }
        }

        /// <summary>
        /// 辞書の保存
        /// </summary>
        private void SaveDic()
        {
            SaveDic("TXT");
        }
        private void SaveDic(params string[] AMode)
        {
            if (AMode.Length == 0)
            {
                SaveDic("TXT");
            }
            else
            {
                SaveDic(AMode[0]);
            }
        }
        private void SaveDic(string AMode)
        {
            // 保存前に辞書ソート
            dic.AddRange(useddic);
            // Used words are merged in first, so the file holds the whole dictionary. Entries are
            // sorted by word with String.Compare, then by higher priority, then by longer
            // description.
            dic.Sort(delegate(DicItem x, DicItem y)
            {
                int c = String.Compare(x.Word, y.Word);
                // Equal words can both be present, for instance after importing a word already in
                // the file; this ordering only places the higher-priority copy first.
                if (c == 0) c = (y.Priority - x.Priority);
                if (c == 0) c = (y.Description.Length - x.Description.Length);
                return c;
            });

            AMode = AMode.ToUpper();
            switch (AMode)
            {
            case "BIN":
                // FileMode.Create overwrites the whole dictionary file.
                using (FileStream fo = new FileStream(dicPath, FileMode.Create, FileAccess.Write))
                using (BinaryWriter bw = new BinaryWriter(fo, Encoding.UTF8))
                {
                    bw.Write(dic.Count);
                    foreach (DicItem d in dic)
                    {
                        // A null word or description is written as empty, so
                        // BinaryWriter.Write(string) always gets a value.
                        bw.Write(d.Word ?? "");
                        bw.Write(d.Description ?? "");
                        bw.Write(d.Priority);
                    }
                }
                break;
            default:
                // Text mode rewrites the file via DicItem.ToString in the system default encoding,
                // the same encoding LoadDic's text branch reads.
                using (StreamWriter fo = new StreamWriter(dicPath, false, Encoding.Default))
                {
                    foreach (DicItem d in dic) fo.WriteLine(d.ToString());
                    fo.Flush();
                }
                break;
            }
        }

        /// <summary>
        /// 辞書ファイルのエクスポート
        /// </summary>
        public void DicExport()
        {
            // エクスポートするファイルパスを取得
            string csvPath = MessageInOut("出力先のデータファイルをフルパスで指定してください ＞");

            // 辞書ファイルを取得
            dic = new List<DicItem>();
            // Loads in the default text mode; useddic is not used here.
            LoadDic();

            // エクスポート
            using (StreamWriter fo = new StreamWriter(new FileStream(csvPath, FileMode.Create), System.Text.Encoding.Default))
            {
                // Export drops the priority column and writes word,description only; importing
                // that file later gives every line priority 0.
                foreach (DicItem d in dic)
                    fo.WriteLine("{0},{1}", d.Word, d.Description);
                fo.Flush();
            }
        }

        /// <summary>
        /// 辞書ファイルのインポート
        /// </summary>
        public void DicImport()
        {
            // インポートするファイルパスを取得
            string csvPath = MessageInOut("読み込むデータファイルをフルパスで指定してください ＞");
            // The path typed by the user is checked before anything is loaded.
            if (!File.Exists(csvPath))
            {
                MessageOut("ファイルが見つかりませんでした, ");
                return;
            }

            // 各変数の初期化
            dic = new List<DicItem>();
            useddic = new List<DicItem>();

            // 辞書ファイルを取得
            LoadDic();

            // インポート
            string[] lstCSV = File.ReadAllLines(csvPath, Encoding.Default);
            foreach (string item in lstCSV)
            {
                // Only the first two comma fields are used, so a description containing commas
                // keeps just the part before its first comma.
                string[] split = item.Split(",".ToCharArray());
                // Lines with an empty word or a leading ー are reported and skipped, as CheckStr
                // would reject them during play; lines containing non-kana characters are skipped
                // silently below.
                if (split[0].Length == 0 || split[0][0] == 'ー')
                {
                    MessageOut(string.Format("スキップ→{0}, ", split[0]));
                    continue;
                }

                // 入力を単語に分解
                bool f = true;
                // The same hiragana test as CheckStr: each character must appear in Hira1 or
                // Hira2.
                for (int i = 0; i < split[0].Length; i++)
                {
                    // そもそもひらがなだったかチェック
                    if (Hira1.IndexOf(split[0][i]) == -1)
                    {   // 他文字判定
                        if (Hira2.IndexOf(split[0][i]) == -1)
                        {
                            f = false;
                            break;
                        }
                    }
                }

                if (f)
                {
                    MessageOut(string.Format("取り込み→{0}, ", split[0]));
                    // Imported words get priority 0, so they rank below words learned during play.
                    // A line without a comma has no description.
                    useddic.Add(new DicItem(split[0], (split.Length > 1 ? split[1] : ""), 0));
                }
            }

            // 辞書ファイル保存
            SaveDic();
        }


        /// <summary>
        /// 実行アプリのパス取得
        /// </summary>
        private static string GetAppPath()
        {
            // The first command-line element is the program path, so the dictionary lives in the
            // executable's directory.
            return Path.GetDirectoryName(Environment.GetCommandLineArgs()[0]);
        }

        /// <summary>
        /// メッセージ専用クラスを作ると数が多くなるので
        /// メソッドはスタティック(static)
        /// 「, 」をCR/LFに変換して出力する
        /// </summary>
        public static void MessageOut(string message)
        {
            // , → CR/LFへ変換
            StringBuilder sb = new StringBuilder(message);
            // Every ", " (comma plus space) becomes a newline; a comma without a following space
            // is printed as it is.
            sb.Replace(", ", Environment.NewLine);
            Console.Write(sb.ToString());
        }
        public static string MessageInOut(string message)
        {
            MessageOut(message);
            // Blocks until a whole line is entered and returns it without the line break.
            return Console.ReadLine();
        }

        /// CLASS/// DicItem - 辞書の単語クラス ///
        [Serializable]
        private class DicItem : ISerializable
        {
            private string _word;
            private string _description;
            private int _priority;
            /// <summary>
            /// Used by the binary loader, which fills in the properties afterwards.
            /// </summary>
            public DicItem()
            {
                _word = "";
                _description = "";
                _priority = 0;
            }
            public DicItem(string AWord, string ADescription, int APriority)
            {
                // Refuses an empty word, since StartChar and LastChar index into it.
                if (AWord.Length == 0) throw new ArgumentException("単語が設定されていません");
                _word = AWord;
                _description= ADescription;
                _priority= APriority;
            }
            /// <summary>
            /// Parses one text-format line; for example "かき,柿,果物,2" gives word かき, description
            /// "柿,果物" and priority 2.
            /// </summary>
            public DicItem(string ACommaText)
            {
                string[] split = ACommaText.Split(",".ToCharArray());
                // The word has no comma and the priority is the last field, so a description that
                // contains commas is everything between them.
                if (split.Length < 3) throw new ArgumentException("辞書レコードにはカンマ区切りデータを指定してください");
                if (split[0].Length == 0) throw new ArgumentException("辞書レコードに単語が設定されていません");
                _word = split[0];
                _description = string.Join(",", split, 1, split.Length - 2);
                _priority = 0;
                // TryParse leaves _priority at 0 when the last field is not a number.
                Int32.TryParse(split[split.Length - 1], out _priority);
            }

            /// <summary>
            /// シリアライズ必須のプロトコル
            /// </summary>
            protected DicItem(SerializationInfo info, StreamingContext context)
            {
                // The keys read here must match those written by GetObjectData.
                if (info == null) throw new ArgumentNullException("info");
                _word = (string)info.GetValue("Word", typeof(string));
                _description = (string)info.GetValue("Description", typeof(string));
                _priority = (int)info.GetValue("Priority", typeof(int));
            }

            /// <summary>
            /// シリアライズ
            /// </summary>
            void ISerializable.GetObjectData(SerializationInfo info, StreamingContext context)
            {
                info.AddValue("Word", _word);
                info.AddValue("Description", _description);
                info.AddValue("Priority", _priority);
            }

            public string Word
            {
                get { return _word; }
                set { _word = value; }
            }
            public string Description
            {
                get { return _description; }
                set { _description = value; }
            }
            public int Priority
            {
                get { return _priority; }
                set { _priority = value; }
            }

            /// <summary>
            /// 先頭文字を参照
            /// </summary>
            public char StartChar
            {
                get
                {
                    // Requires a non-empty word. No folding is applied here; callers compare
                    // against both the raw and the SwitchChar form.
                    return _word[0];
                }
            }

            /// <summary>
            /// 最終文字を参照
            /// </summary>
            public char LastChar
            {
                get
                {
                    char c = _word[_word.Length - 1];
                    if (c == 'ー')
                    {   // ーはうまい事くれないので
                        // For a word made only of ー the scan finds nothing, and ー itself is
                        // returned.
                        for (int i = (_word.Length - 1); i >= 0; i--)
                            if (_word[i] != 'ー')
                            {
                                c = _word[i];
                                break;
                            }
                    }
                    return c;
                }
            }

            /// <summary>
            /// カンマ区切り値へシリアライズ
            /// </summary>
            public override string ToString()
            {
                // Inverse of the text constructor: the priority is always the last field, so
                // commas inside the description survive a save and reload.
                return string.Format("{0},{1},{2}", _word, _description, _priority);
            }
        }
    }
    /// END - Shiritori -

    /// CLASS/// AquesTalk ///
    class AquesTalk
    {
        /// <summary>
        /// Binds the native AquesTalkDa.dll export AquesTalkDa_PlaySync, which takes the text and a
        /// speed value.
        /// </summary>
        [DllImport("AquesTalkDa.dll", EntryPoint = "AquesTalkDa_PlaySync")]
        private static extern int AquesTalkDa_PlaySync(string koe, int iSpeed);

        public static int PlaySync(string koe)
        {
            // Each call waits 20 ms first and passes a fixed speed of 50; the native result is
            // returned, but CheckWord ignores it.
            Thread.Sleep(20);
            return AquesTalkDa_PlaySync(koe, 50);
        }
    }
    /// END - AquesTalk ///
}
