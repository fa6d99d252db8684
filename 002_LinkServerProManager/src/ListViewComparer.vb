' Implments the manual sorting of items by
' columns. 
Public Class ListViewComparer
    Implements IComparer

    ''' <summary>
    ''' Zero-based index into SubItems, where 0 is the item's own text.
    ''' </summary>
    Private m_ColumnNumber As Integer
    Private m_SortOrder As SortOrder

    Public Sub New(ByVal column_number As Integer, ByVal sort_order As SortOrder)
        m_ColumnNumber = column_number
        m_SortOrder = sort_order
    End Sub

    ' Compare the items in the appropriate column
    ' for objects x and y.
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
     Implements System.Collections.IComparer.Compare
        Dim item_x As ListViewItem = DirectCast(x, ListViewItem)
        Dim item_y As ListViewItem = DirectCast(y, ListViewItem)

        ' Get the sub-item values.
        Dim string_x As String
        ' An item with fewer sub-items than the sort column compares as empty text.
        If item_x.SubItems.Count<=m_ColumnNumber then
            string_x ="" 
        else 
            string_x = item_x.SubItems(m_ColumnNumber).Text 
        end if

        Dim string_y As String
        If item_y.SubItems.Count<=m_ColumnNumber then
            string_y ="" 
        else 
            string_y = item_y.SubItems(m_ColumnNumber).Text 
        end if

        ' Compare them.
        If m_SortOrder = SortOrder.Ascending Then
            ' Numbers compare by value, so "10" sorts after "9", where text order would place it
            ' first.
            If IsNumeric(string_x) And IsNumeric(string_y) Then
                Return Val(string_x).CompareTo(Val(string_y))
            Else

                ' Dates are tried only when the pair is not numeric, and both values must parse;
                ' any mixed pair falls back to culture-aware text comparison.
                If IsDate(string_x) And IsDate(string_y) Then
                    Return Date.Parse(string_x).CompareTo(Date.Parse(string_y))
                Else
                    Return String.Compare(string_x, string_y)
                End If
            End If

        Else
            ' Descending order swaps the arguments rather than negating the result, using the same
            ' number, date and text checks.
            If IsNumeric(string_x) And IsNumeric(string_y) Then
                Return Val(string_y).CompareTo(Val(string_x))
            Else
                If IsDate(string_x) And IsDate(string_y) Then
                    Return Date.Parse(string_y).CompareTo(Date.Parse(string_x))
                Else
                    Return String.Compare(string_y, string_x)
                End If
            End If

        End If
    End Function

End Class
