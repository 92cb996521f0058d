Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Namespace PelneNo
Public Class DictionaryData
    Implements IDisposable

    Private _dictName As String
    Private _dictKVPs As Dictionary(Of String, String)
    Private _dictChanged As Boolean

    Public Sub New(ByVal sCommandName As String)
        _dictChanged = True
        _dictName = sCommandName
        _dictKVPs = New System.Collections.Generic.Dictionary(Of String, String)
    End Sub

    Public Sub Add(ByVal sKey As String, ByVal sValue As String)
        ' Dictionary.Add throws if the key is already present, so use Remove first to overwrite a
        ' value.
        _dictKVPs.Add(sKey, sValue)
        _dictChanged = True
    End Sub

    Public Sub Remove(ByVal sKey As String)
        _dictKVPs.Remove(sKey)
        _dictChanged = True
    End Sub

    Public Function Contains(ByVal sKey As String) As Boolean
        Return _dictKVPs.ContainsKey(sKey)
    End Function

    ''' <summary>
    ''' This returns the live dictionary rather than a copy, so changes made through it do not set
    ''' _dictChanged.
    ''' </summary>
    Public ReadOnly Property Items() As Dictionary(Of String, String)
        Get
            Return _dictKVPs
        End Get
    End Property

    Public Function Item(ByVal sKey As String) As String
        Return _dictKVPs.Item(sKey)
    End Function

    Public Function Item(ByVal index As Integer) As String
        ' Positional lookup follows the dictionary's enumeration order.
        Return _dictKVPs.Item(_dictKVPs.Keys(index))
    End Function

    ''' <summary>
    ''' The caller must have a transaction open, because GetObject works in the current top
    ''' transaction and objDictionaryId has already committed its own.
    ''' </summary>
    Public Sub SaveToDatabase(ByVal acDatabase As Database)
        Dim acId As ObjectId = objDictionaryId(acDatabase, True)

        Using acDict As DBDictionary = acId.GetObject(OpenMode.ForWrite)

            'currently all apps just wipe and re-load all data to drawing.
            'however, 2 apps could have sets of data with same key
            'so delete entire existing dictionary and rebuild it
            'other plugins store individual ID values in these, so
            'that they can cope with multiple sets of objects with different versions
            If acDict.Contains(_dictName) Then
                ' Every sub-entry is removed before the command's dictionary itself, so no stale
                ' keys survive into the rebuilt set. The entries are listed first, because removing
                ' while the dictionary is enumerated can skip entries.
                Using acDict2 As DBDictionary = acDict.GetAt(_dictName).GetObject(OpenMode.ForWrite)
                    For Each entry As DBDictionaryEntry In acDict2.Cast(Of DBDictionaryEntry)().ToList()
                        acDict2.Remove(entry.Value)
                    Next
                End Using
                acDict.Remove(_dictName)
            End If
            ' _dictChanged starts True and nothing shown clears it, so every save rebuilds the
            ' full set.
            If _dictChanged Then
                Dim acDict2 As DBDictionary
                acDict2 = New DBDictionary()
                acDict.SetAt(_dictName, acDict2)
                acDatabase.TransactionManager.AddNewlyCreatedDBObject(acDict2, True)
                For Each item As KeyValuePair(Of String, String) In _dictKVPs
                    Dim acXrec As New Xrecord
                    ' Each value is stored as a single text item, which LoadFromDatabase reads
                    ' back as element 0.
                    acXrec.Data = New ResultBuffer(New TypedValue(DxfCode.Text, item.Value))
                    acDict2.SetAt(item.Key, acXrec)
                    acDatabase.TransactionManager.AddNewlyCreatedDBObject(acXrec, True)
                Next item
            End If
        End Using
    End Sub

    Public Sub LoadFromDatabase(ByVal acDatabase As Database)
        Dim colId As ObjectId = objDictionaryId(acDatabase, False)
        If Not colId = ObjectId.Null Then
            Dim acDict As DBDictionary = colId.GetObject(OpenMode.ForRead)
            If acDict.Contains(_dictName) Then
                ' Current values are replaced only when the drawing holds a saved set; otherwise
                ' they are left as they are.
                _dictKVPs.Clear()
                Dim dictId As ObjectId = acDict.GetAt(_dictName)
                Dim cmdDict As DBDictionary = dictId.GetObject(OpenMode.ForRead)
                For Each item As DBDictionaryEntry In cmdDict
                    Dim strKey As String = item.Key
                    Dim currId As ObjectId = item.Value

                    Dim acXrec As Xrecord
                    acXrec = currId.GetObject(OpenMode.ForRead)
                    Dim thisData() As TypedValue = acXrec.Data.AsArray()
                    Dim strValue As String = thisData(0).Value.ToString
                    ' Add would throw on a repeated key, but keys taken from one DBDictionary are
                    ' unique.
                    _dictKVPs.Add(strKey, strValue)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' With bAddIfNotExist False this returns ObjectId.Null when the shared entry is absent.
    ''' </summary>
    Private Function objDictionaryId(ByVal acDatabase As Database, ByVal bAddIfNotExist As Boolean) As ObjectId
        Using acTrans As Transaction = acDatabase.TransactionManager.StartTransaction()

            ' Get the ID of the dictionary or if it doesn't exist then start return
            Dim colorDictId As ObjectId = ObjectId.Null

            ' Open the Named Objects Dictionary
            Dim nod As DBDictionary = acTrans.GetObject(acDatabase.NamedObjectsDictionaryId, OpenMode.ForRead, False)

            ' Check to see if it has an entry for our dictionary
            Dim entryId As ObjectId = ObjectId.Null
            With nod
                ' All commands share this one entry, and each keeps its own sub-dictionary named
                ' by its command name.
                If .Contains("ACAD_COLOR") Then
                    entryId = .GetAt("ACAD_COLOR")
                End If
            End With

            If bAddIfNotExist AndAlso entryId.IsNull Then

                Dim tempDict As New DBDictionary()

                ' Turn on DUPLICATE_RECORD_CLONING
                nod.UpgradeOpen()
                Dim prevDrc As Byte
                ' The previous value is saved here so it can be put back once the entry is added.
                prevDrc = Application.GetSystemVariable("DUPLICATE_RECORD_CLONING")
                Application.SetSystemVariable("DUPLICATE_RECORD_CLONING", 0)

                ' Add the dictionary to the Named Objects Dictionary
                nod.SetAt("ACAD_COLOR", tempDict)
                acTrans.AddNewlyCreatedDBObject(tempDict, True)
                colorDictId = tempDict.ObjectId

                ' Reset DUPLICATE_RECORD_CLONING to its previous value
                Application.SetSystemVariable("DUPLICATE_RECORD_CLONING", prevDrc)
            Else
                colorDictId = entryId
            End If
            acTrans.Commit()
            Return colorDictId
        End Using
    End Function

    ' Protected implementation of Dispose pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Only the managed key-value pairs are held, so clearing them is all that is released.
            _dictKVPs.Clear()
        End If
    End Sub

    ' Public implementation of Dispose pattern callable by consumers.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
