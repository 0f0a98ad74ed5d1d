/*
 * Runs the built game under mono with the real dictionary file format: each test gets a fresh
 * temporary folder, seeds Shiritori.dic there, feeds typed lines through Run and checks the
 * printed text and the files left behind. The constructor and Dispose bracket every test, since
 * xUnit creates a new instance per test, so no dictionary is shared between tests.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using Xunit;

namespace ShiritoriGame.Tests
{
    /// <summary>
    /// ビルドしたゲームを利用者と同じように mono で動かすテスト
    /// Runs the built game under mono as a user does: in a fresh folder, lines typed on standard input.
    /// </summary>
    public class ShiritoriTests : IDisposable
    {
        /// <summary>
        /// The "N" format gives 32 hex digits without hyphens, so every instance gets its own
        /// folder name.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "shiritori-" + Guid.NewGuid().ToString("N"));

        public ShiritoriTests()
        {
            Directory.CreateDirectory(dir);
            // The game runs from dir as its working folder, so the program and its native library
            // must be copied next to the dictionary it reads.
            foreach (string name in new[] { "ShiritoriGame.exe", "libAquesTalkDa.so" })
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(dir, name));
        }

        public void Dispose()
        {
            Directory.Delete(dir, true);
        }

        private string DicPath
        {
            get { return Path.Combine(dir, "Shiritori.dic"); }
        }

        private string Run(string arg, params string[] lines)
        {
            // Run passes arg as the game's command-line argument and returns everything the game
            // printed; an exit code other than zero fails the test.
            ProcessStartInfo info = new ProcessStartInfo("mono", "ShiritoriGame.exe " + arg);
            info.WorkingDirectory = dir;
            info.UseShellExecute = false;
            info.RedirectStandardInput = true;
            info.RedirectStandardOutput = true;
            info.StandardOutputEncoding = Encoding.UTF8;
            // Forcing a UTF-8 locale and omitting the byte-order mark keep the kana readable on
            // both sides and keep the first typed line free of stray bytes.
            info.EnvironmentVariables["LANG"] = "C.UTF-8";
            using (Process p = Process.Start(info))
            {
                // Disposing the writer closes standard input, so the game reaches end of input
                // instead of waiting for more lines.
                using (StreamWriter input = new StreamWriter(p.StandardInput.BaseStream, new UTF8Encoding(false)))
                    input.Write(string.Join("\n", lines) + "\n\n");
                string output = p.StandardOutput.ReadToEnd();
                Assert.True(p.WaitForExit(60000));
                Assert.Equal(0, p.ExitCode);
                return output;
            }
        }

        /// <summary>
        /// Counts non-overlapping occurrences from the length lost by removing them: "abab" with
        /// "ab" gives (4 - 0) / 2 = 2.
        /// </summary>
        private static int Count(string text, string part)
        {
            return (text.Length - text.Replace(part, "").Length) / part.Length;
        }

        [Fact]
        public void GameLearnsWordRaisesUsedWordAndPlayerLosesOnN()
        {
            // The dictionary holds ごりら with a count of 3; after the game uses it the saved count
            // is 4, and the new word りんご is saved with its comma-containing description and a
            // count of 1.
            File.WriteAllText(DicPath, "ごりら,ゴリラ,3\n");
            string output = Run("", "1", "りんご", "林檎,赤い", "らいおん");
            Assert.Contains("「りんご」は初めての言葉です", output);
            Assert.Contains("ごりら (ゴリラ)", output);
            Assert.Contains("言葉の最後に「ん」が付いています！！", output);
            Assert.Contains("あなたの負けです", output);
            string[] saved = { "ごりら,ゴリラ,4", "りんご,林檎,赤い,1" };
            Assert.Equal(saved, File.ReadAllLines(DicPath));

            // 説明にカンマがあっても次のゲームで読み直せる / the next game loads it back
            Run("", "1", "q", "q");
            Assert.Equal(saved, File.ReadAllLines(DicPath));
        }

        [Fact]
        public void ExportWritesWordAndDescription()
        {
            File.WriteAllText(DicPath, "りんご,林檎,1\nごりら,ゴリラ,0\n");
            string csv = Path.Combine(dir, "out.csv");
            Run("EXP", csv);
            Assert.Equal(new[] { "りんご,林檎", "ごりら,ゴリラ" }, File.ReadAllLines(csv));
        }

        [Fact]
        public void ImportAddsHiraganaLinesAtPriorityZero()
        {
            File.WriteAllText(DicPath, "りんご,林檎,1\n");
            string csv = Path.Combine(dir, "in.csv");
            File.WriteAllText(csv, "すいか,西瓜\nメロン,melon\n苺,いちご\nーあ,x\nかき\n");
            string output = Run("IMP", csv);
            Assert.Contains("取り込み→すいか", output);
            Assert.Contains("スキップ→ーあ", output);
            // The lines with メロン, 苺 and ーあ are not in the result, and かき, which has no
            // description, is saved with an empty middle field.
            Assert.Equal(new[] { "かき,,0", "すいか,西瓜,0", "りんご,林檎,1" }, File.ReadAllLines(DicPath));

            Assert.Contains("ファイルが見つかりませんでした", Run("IMP", Path.Combine(dir, "none.csv")));
        }

        [Fact]
        public void OtherArgumentPrintsUsage()
        {
            string output = Run("HELP");
            Assert.Contains("しりとりデータの出力→引数に EXP を指定", output);
            Assert.Contains("しりとりデータの取り込み→引数に IMP を指定", output);
            Assert.False(File.Exists(DicPath));
        }

        [Fact]
        public void ChainsAcrossSmallAndVoicedKanaAndTrailingLongVowel()
        {
            // CPU の候補は毎回ひとつだけ / the computer has one candidate each turn
            File.WriteAllText(DicPath, "いしゃ,医者,0\nうんが,運河,0\nさっかー,サッカー,0\n");
            // とけい → いしゃ, small ゃ read as や for やきゅう → うんが, voiced が read as か for かさ → さっかー,
            // trailing ー skipped for かめ, after which the computer has nothing left.
            string output = Run("", "1", "とけい", "時計", "やきゅう", "野球", "かさ", "傘", "かめ", "亀");
            Assert.DoesNotContain("しりとりになっていません", output);
            Assert.Contains("さっかー (サッカー)", output);
            Assert.Contains("降参です", output);
            Assert.Contains("わたしの負けです", output);
        }

        [Fact]
        public void RefusesBadWordsAndLosesOnUsedWord()
        {
            File.WriteAllText(DicPath, "いと,糸,0\n");
            // ねこ does not follow いと and is refused, while the repeated とけい does follow but ends
            // the game as a loss.
            string output = Run("", "1", "", "リンゴ", "ーあ", "とけい", "時計", "ねこ", "とけい");
            Assert.Contains("入力してください", output);
            Assert.Contains("入力はひらがなで行ってください", output);
            Assert.Contains("その言葉は変です → ーあ", output);
            Assert.Contains("しりとりになっていません いと → ねこ", output);
            Assert.Contains("一度使った言葉を使いました → とけい", output);
            Assert.Contains("あなたの負けです", output);
        }

        [Fact]
        public void InvalidTurnAndSingleQAskAgain()
        {
            // The turn prompt appears three times because 3 and x are refused; each q or Q at the
            // word prompt asks for confirmation, where n resumes and Q quits.
            string output = Run("", "3", "x", "1", "Q", "n", "q", "Q");
            Assert.Equal(3, Count(output, "先攻と後攻とどちらで始めますか"));
            Assert.Equal(2, Count(output, "本当にやめますか"));
            Assert.Equal(2, Count(output, "あなた＞"));
            Assert.Contains("あなたの負けです", output);
        }
    }
}
