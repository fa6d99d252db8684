''' <summary>
''' Class QueryableExtension
''' </summary>
Friend NotInheritable Class QueryableExtension
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Set the source orderby for query
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source">Source collection.</param>
    ''' <param name="propertyName">The name of field need to set the sort for it.</param>
    ''' <param name="asc">If sort asc, true; desc, false</param>
    ''' <returns>Return the generated Linq expression method.</returns>
    Public Shared Function OrderBy(Of T)(ByVal source As System.Linq.IQueryable(Of T), ByVal propertyName As String, _
 ByVal asc As Boolean) As System.Linq.IQueryable(Of T)
        ' Builds p => p.[propertyName] at runtime so the sort field can come from a string and
        ' still run on the query provider.
        Dim sourceType = GetType(T)
        Dim methodName = If(asc, "OrderBy", "OrderByDescending")
        ' GetProperty is case-sensitive; an unknown name gives Nothing and MakeMemberAccess then
        ' throws ArgumentNullException.
        Dim [property] = sourceType.GetProperty(propertyName)
        Dim parameter = Linq.Expressions.Expression.Parameter(sourceType, "p")
        Dim propertyAccess = Linq.Expressions.Expression.MakeMemberAccess(parameter, [property])
        Dim orderByExpression = Linq.Expressions.Expression.Lambda(propertyAccess, parameter)
        ' Passing the element type and property type selects Queryable.OrderBy(Of T, TKey); Quote
        ' keeps the lambda as a tree the provider can translate.
        Dim resultExpression = Linq.Expressions.Expression.[Call](GetType(Linq.Queryable), methodName, New Type() {sourceType, [property].PropertyType}, _
            source.Expression, Linq.Expressions.Expression.Quote(orderByExpression))
        Return source.Provider.CreateQuery(Of T)(resultExpression)
    End Function
End Class
