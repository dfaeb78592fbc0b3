'Sortiert die Zeilen von downloadbareprogramme.txt (Felder durch ** getrennt)
'nach den angegebenen Feldnummern; eine negative Nummer sortiert absteigend

Public Class ColumnSorter
	Implements IComparer

	''' <summary>
	''' Field numbers in priority order; a negative number sorts that field descending. {-3, 5}
	''' orders by field 3 descending, ties by field 5 ascending.
	''' </summary>
	Private mSpalten() As Integer

	Public Sub New(ByVal Spalten() As Integer)
		mSpalten = Spalten
	End Sub

	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
		Dim mFelderX() As String = CStr(x).Split(New String() {"**"}, StringSplitOptions.None)
		Dim mFelderY() As String = CStr(y).Split(New String() {"**"}, StringSplitOptions.None)
		For Each mSpalte As Integer In mSpalten
			Dim mNummer As Integer = Math.Abs(mSpalte)
			Dim mErgebnis As Integer = String.Compare(Feld(mFelderX, mNummer), Feld(mFelderY, mNummer))
			If mErgebnis <> 0 Then
				If mSpalte < 0 Then Return -mErgebnis Else Return mErgebnis
			End If
		Next
		Return 0
	End Function

	Private Function Feld(ByVal Felder() As String, ByVal Nummer As Integer) As String
		' A line with fewer fields compares as empty text in the missing one.
		If Nummer < Felder.Length Then Return Felder(Nummer) Else Return ""
	End Function

End Class
