' Helpers that split attribute lists and number strings, and filter numbers by DN ranges.
Imports QuataRo.Tariscope.DAL

Public Class SyncronizationHelpers

    ''' <summary>
    ''' Keeps entries that IsNumeric accepts and that lie inclusively within any plan, e.g. 205
    ''' within 200–299; an empty plan list keeps none.
    ''' </summary>
    Public Shared Function FilterNumbers(ByVal dnList As IEnumerable(Of String), ByVal dnPlans As List(Of DNRange)) As IEnumerable(Of String)
        Return dnList.Where(Function(x) DatabaseModelExtensions.IsNumeric(x)).
               Where(Function(itmDn) dnPlans.Any(Function(plan) CLng(itmDn) >= plan.FromDN AndAlso CLng(itmDn) <= plan.ToDN))
    End Function

    Public Shared Function GetAdMappedPropertyNames(ByVal ldapFields As String) As IEnumerable(Of String)
        Return ldapFields.Split(","c)
    End Function
    Public Shared Function ExtractNumbers(ByVal numberInfo As String, ByVal removeCahrs As Boolean) As String()
        If removeCahrs Then
            ' Semicolons also separate numbers, e.g. "(12) 3-4; 56" becomes "1234" and "56".
            Return numberInfo.Replace("(", "").Replace(")", "").Replace(" ", "").Replace("-", "").Replace("+", "").Replace(";", ",").Split(","c)
        Else
            Return numberInfo.Replace(";", ",").Split(","c)
        End If
    End Function
End Class
