Namespace My.Resources

    ''' <summary>
    ''' Texts of the list menus and the export entries.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("QuataRo.Shared.TableControl.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property GroupByThisColumn() As String
            Get
                Return ResourceManager.GetString("GroupByThisColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LockGroupingOnThisColumn() As String
            Get
                Return ResourceManager.GetString("LockGroupingOnThisColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SortInAscendingOrder() As String
            Get
                Return ResourceManager.GetString("SortInAscendingOrder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SortInDescendingOrder() As String
            Get
                Return ResourceManager.GetString("SortInDescendingOrder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TurnOffGrouping() As String
            Get
                Return ResourceManager.GetString("TurnOffGrouping", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UnlockGroupingOnThisColumn() As String
            Get
                Return ResourceManager.GetString("UnlockGroupingOnThisColumn", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property RemoveSort() As String
            Get
                Return ResourceManager.GetString("RemoveSort", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AplikovatFilter() As String
            Get
                Return ResourceManager.GetString("AplikovatFilter", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VycistitVsechnyFiltry() As String
            Get
                Return ResourceManager.GetString("VycistitVsechnyFiltry", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Filtrovani() As String
            Get
                Return ResourceManager.GetString("Filtrovani", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property VyberVse() As String
            Get
                Return ResourceManager.GetString("VyberVse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportToExcel() As String
            Get
                Return ResourceManager.GetString("ExportToExcel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportToHTML() As String
            Get
                Return ResourceManager.GetString("ExportToHTML", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportToCsv() As String
            Get
                Return ResourceManager.GetString("ExportToCsv", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExportToPdf() As String
            Get
                Return ResourceManager.GetString("ExportToPdf", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
