/*
 * Unit tests without a database for the ticket collection clsColTikets and its tickets clsSon, the
 * MyCommonuse string and XML helpers, and clsLVCompareByName. Tickets are made through
 * GenerateAson, as the program makes them, and then filled from "FIELD=value" pairs. The tests pin
 * down lookups by POST_NO and by file name, the flag counts, RESULT_NUM renumbering and maximum,
 * sorting and deep cloning. Each expected value can be traced from the literal tickets built in
 * that test.
 */
using System.Collections;
using System.IO;
using System.Windows.Forms;
using EasyView;
using Xunit;

public class TicketTests
{
    /// <summary>
    /// Used only as a source of new tickets. Task collects them into fresh collections.
    /// </summary>
    static readonly clsColTikets Maker = new clsColTikets();

    // A son made as the program makes one, with "FIELD=value" pairs filled in.
    static clsSon Son(params string[] fields)
    {
        clsSon son = Maker.GenerateAson();
        foreach (string f in fields)
        {
            // Splits at every '=', and only the text between the first and second one becomes the
            // value.
            string[] kv = f.Split('=');
            son[kv[0]] = kv[1];
        }
        return son;
    }

    static clsColTikets Task(params clsSon[] sons)
    {
        clsColTikets tk = new clsColTikets();
        foreach (clsSon son in sons)
        {
            tk.AddSon(son);
        }
        return tk;
    }

    [Fact]
    public void KeyLookupMatchesChalkedOnly()
    {
        clsSon chalked = Son("POST_NO=1", "CHALK_FLAG=1");
        clsColTikets tk = Task(Son("POST_NO=1", "CHALK_FLAG=0"), chalked, Son("POST_NO=2", "CHALK_FLAG=0"));
        // The string indexer looks up POST_NO among chalked tickets only. It passes over the first
        // ticket with POST_NO 1, which has CHALK_FLAG 0, and gives null for POST_NO 2, which is
        // unchalked.
        Assert.Same(chalked, tk["1"]);
        Assert.Null(tk["2"]);
    }

    [Fact]
    public void CountsSealAndChalkFlags()
    {
        clsColTikets tk = Task(
            Son("SEAL_FLAG=4", "CHALK_FLAG=1", "CHECK_FLAG=0"), Son("SEAL_FLAG=3", "CHALK_FLAG=1", "CHECK_FLAG=1"),
            Son("SEAL_FLAG=5", "CHALK_FLAG=1", "CHECK_FLAG=1"), Son("SEAL_FLAG=9", "CHALK_FLAG=0", "CHECK_FLAG=1"));
        Assert.Equal(1, tk.CountHaveSealed());
        Assert.Equal(1, tk.CountNoSealed());
        Assert.Equal(1, tk.CountFaultSealed());
        // Chalked and unchecked: only the first ticket, so 1. Chalked and checked: the second and
        // third, so 2. The fourth is unchalked and counts in neither.
        Assert.Equal(1, tk.CountHaveChalkedNotChecked());
        Assert.Equal(2, tk.CountHaveChalkedAndChecked());
    }

    [Fact]
    public void GetItemsByFileNameFiltersIndexAndChalk()
    {
        clsSon indexed = Son("FILE_NAME=a.tif", "CHALK_FLAG=0");
        indexed.FromIndex = true;
        clsSon chalked = Son("FILE_NAME=A.TIF", "CHALK_FLAG=1");
        clsColTikets tk = Task(indexed, chalked, Son("FILE_NAME=a.tif", "CHALK_FLAG=0"), Son("FILE_NAME=b.tif"));
        // File names match without regard to case, so "A.tif" finds a.tif, A.TIF and the plain
        // a.tif (3), but not b.tif.
        Assert.Equal(3, tk.GetItemsByFileName("A.tif").Count);
        Assert.Equal(new[] { indexed }, tk.GetItemsByFileName("a.tif", true).ToArray());
        // With false only one of the two tickets not from the index comes back, so the chalk flag
        // filters as well.
        Assert.Single(tk.GetItemsByFileName("a.tif", false));
        Assert.Same(indexed, tk.EchoOneSonOfIndexxmlByFileName("A.TIF"));
    }

    [Fact]
    public void ResultNumbersAreRenumberedAndMaximised()
    {
        clsColTikets tk = Task(Son("FILE_NAME=a", "POST_NO=1", "CHALK_FLAG=1", "RESULT_NUM=7"),
            Son("FILE_NAME=a", "POST_NO=2", "CHALK_FLAG=0", "RESULT_NUM=9"),
            Son("FILE_NAME=a", "POST_NO=3", "CHALK_FLAG=1", "RESULT_NUM=5"),
            Son("FILE_NAME=b", "POST_NO=4", "CHALK_FLAG=1", "RESULT_NUM=8"));
        // The maximum over file "a" takes 7, 9 and 5, whatever their chalk flag, giving 9.
        Assert.Equal(9, tk.GetMaxResultNumByFileName("a"));
        tk.MakeRightResultNum("a");
        // Chalked tickets of "a" are renumbered in order from 0: POST_NO 1 becomes 0 and POST_NO 3
        // becomes 1. The unchalked 9 and file b's 8 are left as they were.
        Assert.Equal(new[] { "0", "9", "1", "8" }, new[] { tk[0]["RESULT_NUM"], tk[1]["RESULT_NUM"], tk[2]["RESULT_NUM"], tk[3]["RESULT_NUM"] });
        Assert.Equal(0, tk.GetMaxResultNumByFileName("none"));
        tk[3]["RESULT_NUM"] = "x";
        // No ticket with the file name gives 0, while a RESULT_NUM that isn't a number gives
        // IntNULL.
        Assert.Equal(MyDef.DIYValue.IntNULL, tk.GetMaxResultNumByFileName("b"));
    }

    [Fact]
    public void SortAndCloneKeepSons()
    {
        clsColTikets tk = Task(Son("FILE_NAME=c"), Son("FILE_NAME=a"), Son("FILE_NAME=b"));
        tk.BatchInfo = "20061220/3202/2363/E1/CUR";
        tk.Sort();
        Assert.Equal(new[] { "a", "b", "c" }, new[] { tk[0]["FILE_NAME"], tk[1]["FILE_NAME"], tk[2]["FILE_NAME"] });

        // Clone copies BatchInfo and every ticket deeply, so renaming a ticket in the copy leaves
        // the original "a".
        clsColTikets copy = tk.Clone();
        copy[0]["FILE_NAME"] = "z";
        Assert.Equal(3, copy.Count);
        Assert.Equal(tk.BatchInfo, copy.BatchInfo);
        Assert.Equal("a", tk[0]["FILE_NAME"]);

        clsSon son = tk[1].Clone();
        son["FILE_NAME"] = "y";
        Assert.Equal("b", tk[1]["FILE_NAME"]);
        // An unknown key reads as null instead of throwing.
        Assert.Null(son["NO_SUCH_KEY"]);
    }

    [Fact]
    public void StringRules()
    {
        // Field 3 of the batch string is "E1". An index past the last field gives null, the
        // two-argument form gives the last field, and a trailing separator gives "".
        Assert.Equal("E1", MyCommonuse.IsolateString("20061220/3202/2363/E1/CUR", (int)MyDef.BatchInfo.Employee, '/'));
        Assert.Null(MyCommonuse.IsolateString("a/b", 5, '/'));
        Assert.Equal("CUR", MyCommonuse.IsolateString("20061220/3202/2363/E1/CUR", '/'));
        Assert.Equal("", MyCommonuse.IsolateString("a/", '/'));
        // Counts fields, that is separators plus one, so the empty string gives 1.
        Assert.Equal(3, MyCommonuse.CountSpliters("a|b|c", '|'));
        Assert.Equal(1, MyCommonuse.CountSpliters("", '|'));
        // Reads the leading digits, "0213E1" → 213, and gives 0 when there are none.
        Assert.Equal(213, MyCommonuse.GetIntName("0213E1"));
        Assert.Equal(0, MyCommonuse.GetIntName("ab"));
        // CombineString(3) joins four zeros. The three-argument form replaces the field at the
        // index and gives null when that index is past the end.
        Assert.Equal("0|0|0|0", MyCommonuse.CombineString(3));
        Assert.Equal("0|5|0", MyCommonuse.CombineString("0|0|0", 1, "5"));
        Assert.Null(MyCommonuse.CombineString("0|0|0", 3, "5"));
    }

    [Fact]
    public void XmlRules()
    {
        string path = Path.Combine(Path.GetTempPath(), "easyview-xml.xml");
        File.WriteAllText(path, "<R><A> one </A><A>two</A><B><C>x</C></B></R>");
        // Reads the first matching element's text trimmed. A missing element or a missing file
        // gives null.
        Assert.Equal("one", MyCommonuse.xmlReadFirstValue("A", path));
        Assert.Null(MyCommonuse.xmlReadFirstValue("Z", path));
        Assert.Equal(2, MyCommonuse.xmlGetList("A", path).Count);
        Assert.Equal("C", MyCommonuse.xmlGetChildren("B", path).FirstChild.Name);
        Assert.Null(MyCommonuse.xmlGetList("A", path + ".missing"));
        Assert.Null(MyCommonuse.xmlGetChildren("A", path + ".missing"));
    }

    [Fact]
    public void CompareByNameBothWays()
    {
        ListViewItem nine = new ListViewItem(new[] { "x", "9" });
        ListViewItem ten = new ListViewItem(new[] { "x", "10" });
        // The two directions give opposite signs for the same pair, and a column past the subitems
        // compares as equal.
        Assert.True(new clsLVCompareByName(1, true).Compare(ten, nine) < 0);
        Assert.True(new clsLVCompareByName(1, false).Compare(ten, nine) > 0);
        Assert.Equal(0, new clsLVCompareByName(5, true).Compare(ten, nine));
    }
}
