/*
 * Adds a string extension that collapses runs of one repeated letter.
 */
namespace SelnoTix.NavigationDatabase.Entity;

public static class stringclass {
    /// <summary>
    /// Case-sensitive and letters only: "AAB11" gives "AB11" and "Aa" is unchanged; text must not
    /// be null.
    /// </summary>
    public static string TrimRepeatedLetters(this string text) {
        string result = "";
        foreach (char c in text) {
            if (result.Length == 0 || !char.IsLetter(c)) { result += c.ToString(); continue; }
            if (result[result.Length - 1] != c) { result += c.ToString(); }
        }
        return result;
    }
}
