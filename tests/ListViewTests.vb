''' <summary>
''' Tests the list view column sorter and the word helpers. Sorting on column 1, whose texts are 3,
''' 1 and 2, must order the rows b, c, a ascending, and a, c, b once Order is switched to Descending
''' and Sort is called again. MakeLong(1, -1) must put 1 in the low 16 bits and -1 (&amp;HFFFF) in
''' the high ones, giving &amp;HFFFF0001, which LoWord and HiWord split back into signed Shorts.
''' </summary>
Public Class ListViewTests

    <Fact>
    Public Sub ListViewColumnSorterSortsBySortColumnBothWays()
        Using Items As New ListView()
            Items.Columns.Add("Name")
            Items.Columns.Add("Size")
            For Each Row As String() In {New String() {"a", "3"}, New String() {"b", "1"}, New String() {"c", "2"}}
                Items.Items.Add(New ListViewItem(Row))
            Next
            Dim Handle As IntPtr = Items.Handle ' Mono's ListView sorts only once its handle is created
            Dim Sorter As New ListViewColumnSorter With {.SortColumn = 1, .Order = SortOrder.Ascending}
            Items.ListViewItemSorter = Sorter
            Items.Sort()
            Assert.Equal({"b", "c", "a"}, Items.Items.Cast(Of ListViewItem)().Select(Function(Item) Item.Text))
            Sorter.Order = SortOrder.Descending
            Items.Sort()
            Assert.Equal({"a", "c", "b"}, Items.Items.Cast(Of ListViewItem)().Select(Function(Item) Item.Text))
        End Using
    End Sub

    <Fact>
    Public Sub WordConverterPacksAndSplitsWords()
        Dim LongValue As Integer = WordConverter.MakeLong(1, -1)
        Assert.Equal(&HFFFF0001, LongValue)
        Assert.Equal(1S, WordConverter.LoWord(LongValue))
        Assert.Equal(-1S, WordConverter.HiWord(LongValue))
    End Sub
End Class
