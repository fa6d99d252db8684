''' <summary>
''' Loads one page of a query into itself as a List(Of T). The constructor takes a 1-based page
''' number, stores it zero-based in PageIndex, counts the whole source, then adds only that page's
''' items. For example, 23 items with page 3 and size 10 give TotalPages = Ceiling(23/10) = 3, then
''' Skip(2*10) and Take(10), which yields 3 items. The count and the page are two separate queries
''' on the source. A page size of 0 makes the division non-finite, and CInt then throws
''' OverflowException.
''' </summary>
Class PaginatedList(Of T)
    Inherits List(Of T)

    Private _PageIndex As Integer
    Private _PageSize As Integer
    Private _TotalCount As Integer
    Private _TotalPages As Integer

    Public Property PageIndex() As Integer
        Get
            Return _PageIndex
        End Get
        Private Set(value As Integer)
            _PageIndex = value
        End Set
    End Property

    Public Property PageSize() As Integer
        Get
            Return _PageSize
        End Get
        Private Set(value As Integer)
            _PageSize = value
        End Set
    End Property

    Public Property TotalCount() As Integer
        Get
            Return _TotalCount
        End Get
        Private Set(value As Integer)
            _TotalCount = value
        End Set
    End Property

    Public Property TotalPages() As Integer
        Get
            Return _TotalPages
        End Get
        Private Set(value As Integer)
            _TotalPages = value
        End Set
    End Property

    Public Sub New(source As IQueryable(Of T), pIndex As Integer, pSize As Integer)
        PageIndex = pIndex - 1 'index and size for memory storing first page is 1, we need start from zero
        PageSize = pSize

        TotalCount = source.Count()
        TotalPages = CInt(Math.Ceiling(TotalCount / CDbl(PageSize)))
        AddRange(source.Skip(PageIndex * PageSize).Take(PageSize))
    End Sub
End Class
