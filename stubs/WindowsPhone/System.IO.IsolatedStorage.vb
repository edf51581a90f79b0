' Stands in for the phone's IsolatedStorageSettings: the values, each with its type, kept in a file of the
' application's user isolated store, so a later start reads what an earlier stored.
Imports System.Globalization

Namespace System.IO.IsolatedStorage

    Public NotInheritable Class IsolatedStorageSettings
        Private Const FileName = "ApplicationSettings"
        Private ReadOnly _values As New Dictionary(Of String, Object)

        Private Sub New()
            Using store = IsolatedStorageFile.GetUserStoreForApplication()
                If Not store.FileExists(FileName) Then Return
                Using reader As New StreamReader(store.OpenFile(FileName, FileMode.Open))
                    Do While reader.Peek() >= 0
                        Dim fields = reader.ReadLine().Split(ControlChars.Tab)
                        _values(fields(0)) = Convert.ChangeType(fields(2), Type.GetType(fields(1)), CultureInfo.InvariantCulture)
                    Loop
                End Using
            End Using
        End Sub

        ' Read from the store each time, as it stands then.
        Public Shared ReadOnly Property ApplicationSettings As IsolatedStorageSettings
            Get
                Return New IsolatedStorageSettings()
            End Get
        End Property

        Default Public Property Item(key As String) As Object
            Get
                Return _values(key)
            End Get
            Set(value As Object)
                _values(key) = value
                Using store = IsolatedStorageFile.GetUserStoreForApplication(), writer As New StreamWriter(store.CreateFile(FileName))
                    For Each pair In _values
                        writer.WriteLine(String.Join(ControlChars.Tab, pair.Key, pair.Value.GetType().FullName, Convert.ToString(pair.Value, CultureInfo.InvariantCulture)))
                    Next
                End Using
            End Set
        End Property

        Public Function Contains(key As String) As Boolean
            Return _values.ContainsKey(key)
        End Function
    End Class

End Namespace
