''' <summary>
''' Keeps a replaceable list of document records, each holding a window handle and a name. It finds
''' the record for AutoCAD's active document by comparing that document's HWND32 with each stored
''' HWND. The lookup returns the first match in list order, or Nothing when no record matches.
''' </summary>
Class XRDocumentsCollectionClass
    Dim p_xrdocuments As New List(Of XRDocumentClass)
    Friend Property XRDocuments() As List(Of XRDocumentClass)
        Get
            Return p_xrdocuments
        End Get
        Set(ByVal v As List(Of XRDocumentClass))
            p_xrdocuments = v
        End Set
    End Property
    Friend Function ActiveXRDocument() As XRDocumentClass
        Dim activeDoc As Autodesk.AutoCAD.Interop.AcadDocument = Nothing
        activeDoc = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, Autodesk.AutoCAD.Interop.AcadApplication).ActiveDocument
        For i As Integer = 0 To Me.XRDocuments.Count - 1 Step 1
            ' HWND32 is read through a late-bound Object, so the member is resolved at run time
            ' rather than checked against the interop type.
            If Me.XRDocuments.Item(i).HWND = CObj(activeDoc).HWND32 Then
                Return (Me.XRDocuments.Item(i))
            End If
        Next
        Return Nothing
    End Function
End Class
Class XRDocumentClass
    Dim p_hwnd As Integer
    Dim p_name As String
    Friend Property HWND() As Integer
        Get
            Return p_hwnd
        End Get
        Set(ByVal v As Integer)
            p_hwnd = v
        End Set
    End Property
    Friend Property Name() As String
        Get
            Return p_name
        End Get
        Set(ByVal v As String)
            p_name = v
        End Set
    End Property
End Class
