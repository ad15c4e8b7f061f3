' Holds helpers for a reflection-facing class in two groups: database access and desktop/image
' handling. ReadDatabases loads connection lines from an encrypted config file,
' GetDbStringConnection looks up a connection string by upper-cased name, and PrepareSQL builds
' parameter placeholders that ExecuteNonQuery and ExecuteQuery later run under any transaction
' registered for that database. The image helpers accept either an Image or a path, loading paths
' through LoadUnlockedImage or LoadImage. The desktop methods work on the form stored by
' SetDesktopForm and do nothing until it has been set.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing.Drawing2D

Partial Public Class ClsReflection

	Public Function GetDbStringConnection(nomedb As String) As String
		GetDbStringConnection = ""
		Try
			' The key is upper-cased, so lookups ignore case. A name missing from the collection
			' throws, which shows a message and ends the application rather than returning an
			' empty string.
			GetDbStringConnection = CollDatabasesRutime(UCase$(nomedb))
		Catch ex As Exception
			MsgBox("Database " & nomedb & " not found in config file. [" & PATH_DBS & "]")
			ApplicationTerminate()
		End Try
	End Function

	Public Function ReadDatabases(chiave As String) As Collection
		' The key is kept in a shared field before the file is read.
		SQL_DECRYPT_PASSWORD = chiave
		ReadDatabases = New Collection
		Dim sPath As String = PATH_DBS
		' When no path is configured, the folder of the running executable becomes the default and
		' is stored back in PATH_DBS for later calls.
		If sPath = "" Then
			Dim ApplicationInfo As New IO.FileInfo(Application.ExecutablePath)
			PATH_DBS = ApplicationInfo.DirectoryName
			sPath = PATH_DBS
		End If
		sPath = sPath & "\"

		If IO.File.Exists(sPath & "Config\DatabaseConnections") Then
			' Line feeds are removed and the text is split on carriage returns, so CRLF and CR
			' line endings both give one entry per line. A trailing line break adds an empty
			' entry.
			Dim righe() As String =
				Split(Replace(ReadEncryptedFile(sPath & "Config\DatabaseConnections"), vbLf, ""), vbCr)
			For Each s As String In righe
				ReadDatabases.Add(s)
			Next
		End If
	End Function

	Public Function GetDesktop() As Object
		GetDesktop = gFrmDesktop
	End Function

	Public Function PrepareSQL(dbname As String, MyRecord As Object, MyCommand As Object, tipo As Integer,
							   excluding As Object) As String
		' The type entry is "x|provider": element 0 is passed to AddParameter and element 1 picks
		' the placeholder style.
		Dim dbtype As String() = Split(CollDatabasesRutimeType(UCase$(dbname)), "|")
		PrepareSQL = ""
		Dim campi() As String = Split(MyRecord.__Fields, "|")
		For Each campo As String In campi
			Dim skip As Boolean = False
			' excluding must be an array; an empty one skips the check. Names are compared without
			' regard to case.
			If excluding.Length > 0 Then
				For e As Integer = 0 To UBound(excluding)
					If UCase$(campo) = UCase$(excluding(e)) Then
						skip = True
						Exit For
					End If
				Next
				If skip Then Continue For
			End If

			If PrepareSQL <> "" Then PrepareSQL = PrepareSQL & ", "
			' ODBC uses positional "?" markers, so parameters must be added in field order, which
			' this loop does. Other providers use named "@par" markers. For fields "ID|NAME" with
			' ID excluded and tipo 1, the result is "NAME = @parNAME"; with tipo 0 it is
			' "@parNAME".
			Select Case UCase$(dbtype(1))
				Case "ODBC"
					If tipo = 0 Then
						PrepareSQL = PrepareSQL & " ? "
					Else
						PrepareSQL = PrepareSQL & campo & " = ? "
					End If
					AddParameter(MyCommand, "@par" & campo,
								 First.Commons.Property.DynaAccessUtils.GetProperty(MyRecord, campo), dbtype(0))
				Case Else
					If tipo = 0 Then
						PrepareSQL = PrepareSQL & "@par" & campo
					Else
						PrepareSQL = PrepareSQL & campo & " = @par" & campo
					End If
					AddParameter(MyCommand, "@par" & campo,
								 First.Commons.Property.DynaAccessUtils.GetProperty(MyRecord, campo), dbtype(0))
			End Select
		Next

	End Function

	Public Sub ChangeWallPaper(percorso As String, Optional tipo As Integer = 0)
		If IsNothing(gFrmDesktop) Then Exit Sub
		percorso = GetRelativePath(percorso)
		' A tipo outside 0 to 4 leaves the current layout unchanged.
		Select Case tipo
			Case 0
				CType(gFrmDesktop, Form).BackgroundImageLayout = ImageLayout.None
			Case 1
				CType(gFrmDesktop, Form).BackgroundImageLayout = ImageLayout.Tile
			Case 2
				CType(gFrmDesktop, Form).BackgroundImageLayout = ImageLayout.Stretch
			Case 3
				CType(gFrmDesktop, Form).BackgroundImageLayout = ImageLayout.Center
			Case 4
				CType(gFrmDesktop, Form).BackgroundImageLayout = ImageLayout.Zoom
		End Select
		' A path that fails to load gives Nothing, which clears the background.
		gFrmDesktop.BackgroundImage = LoadImage(percorso)
	End Sub

	Public Sub SetDesktopText(titolo As String)
		If IsNothing(gFrmDesktop) Then Exit Sub
		gFrmDesktop.Text = titolo
	End Sub

	''' <summary>
	''' The stored form is what GetDesktop returns and what ChangeWallPaper and SetDesktopText
	''' change.
	''' </summary>
	Public Sub SetDesktopForm(finestra As System.Windows.Forms.Form)
		finestra.IsMdiContainer = True
		finestra.WindowState = FormWindowState.Maximized
		gFrmDesktop = finestra
	End Sub

	Public Function ResizeImage(source As Object, size As System.Drawing.Size, Optional preserveAspectRatio As Boolean = True) As System.Drawing.Image
		If IsNothing(source) Then Return Nothing
		Dim img As Image = Nothing
		If TypeOf source Is String Then
			img = LoadUnlockedImage(source)
		Else
			img = CType(source, Image)
		End If

		Dim newWidth As Integer
		Dim newHeight As Integer
		If preserveAspectRatio Then
			Dim originalWidth As Integer = img.Width
			Dim originalHeight As Integer = img.Height
			Dim percentWidth As Single = CSng(size.Width) / CSng(originalWidth)
			Dim percentHeight As Single = CSng(size.Height) / CSng(originalHeight)
			' The smaller factor is used so the result fits inside size. For 400x200 into 200x200,
			' the factors are 0.5 and 1.0, giving 200x100.
			Dim percent As Single = If(percentHeight < percentWidth, percentHeight, percentWidth)
			newWidth = CInt(originalWidth * percent)
			newHeight = CInt(originalHeight * percent)
		Else
			newWidth = size.Width
			newHeight = size.Height
		End If

		' A new bitmap is always returned; the source image is left as it is.
		Dim newImage As Image = New Bitmap(newWidth, newHeight)
		Using graphicsHandle As Graphics = Graphics.FromImage(newImage)
			graphicsHandle.InterpolationMode = InterpolationMode.HighQualityBicubic
			graphicsHandle.DrawImage(img, 0, 0, newWidth, newHeight)
		End Using
		Return newImage
	End Function

	Public Function ImageToGrayScale(source As Object) As Image
		If IsNothing(source) Then Return Nothing
		ImageToGrayScale = Nothing
		Try
			Dim img As Image = Nothing
			If TypeOf source Is String Then
				img = LoadUnlockedImage(source)
			Else
				img = CType(source, Image)
			End If
			Dim bm As New Bitmap(img)
			Dim X As Integer = bm.Width
			Dim Y As Integer = bm.Height
			Dim GrayScale As New Bitmap(bm.Width, bm.Height)
			For X = 0 To bm.Width - 1
				For Y = 0 To bm.Height - 1
					Dim C As Color = bm.GetPixel(X, Y)

					'Get the RGB values in a single variable
					Dim r As Byte = C.R
					Dim g As Integer = C.G
					Dim b As Integer = C.B
					' Gray is the plain mean of the three channels: (30, 60, 90) gives 60. Because
					' g and b are Integer, the sum cannot overflow a Byte.
					Dim gs As Integer = CInt((r + g + b) / 3)

					'Set the pixel data with our new grayscale data
					GrayScale.SetPixel(X, Y, Color.FromArgb(gs, gs, gs))

					'Return the image
					ImageToGrayScale = GrayScale

				Next
			Next
		Catch ex As Exception
			' Any failure is logged and the function returns Nothing.
			ConsWrite(ex.Message.ToString, 0)
		End Try
	End Function

	Public Function LoadImage(percorso As Object) As Image
		If TypeOf percorso Is Image Then Return percorso
		LoadImage = Nothing
		If percorso.Trim = "" Then Return Nothing
		Try
			percorso = GetRelativePath(percorso)
			' Paths ending in DCM, in any case, are not decoded and give Nothing.
			If Not UCase$(percorso).EndsWith("DCM") Then
				' GDI+ needs the source stream to stay open for the life of an image made with
				' Image.FromStream, so the stream is kept in a shared field instead of being
				' closed here.
				globalfs = New FileStream(percorso, FileMode.Open, FileAccess.Read)
				LoadImage = Image.FromStream(globalfs)
			End If
		Catch ex As Exception
			LoadImage = Nothing
		End Try
	End Function

	Public Sub Setinaddparameter(valore As Boolean)
		inaddparameter = valore
	End Sub

	Public Function LoadUnlockedImage(percorso As Object) As Image
		If TypeOf percorso Is Image Then Return percorso
		LoadUnlockedImage = Nothing
		If percorso.Trim = "" Then Return Nothing
		Try
			percorso = GetRelativePath(percorso)
			If Not UCase$(percorso).EndsWith("DCM") Then
				Dim fs As New FileStream(percorso, FileMode.Open, FileAccess.Read)
				' The image is read from a copy in memory, so closing the file leaves it whole.
				LoadUnlockedImage = Image.FromStream(New MemoryStream(New BinaryReader(fs).ReadBytes(CInt(fs.Length))))
				' While the flag set by Setinaddparameter is True, the file stream is left open.
				If Not inaddparameter Then
					fs.Close()
				End If
			End If
		Catch ex As Exception
			LoadUnlockedImage = Nothing
		End Try
	End Function

	Public Shared Function ConvertToARGB(original As Bitmap) As Bitmap
		Dim newBitmap As New Bitmap(original.Width, original.Height, PixelFormat.Format32bppArgb)
		' Copying the resolution keeps DrawImageUnscaled drawing one source pixel per target
		' pixel.
		newBitmap.SetResolution(original.HorizontalResolution, original.VerticalResolution)
		Dim g As Graphics = Graphics.FromImage(newBitmap)
		g.DrawImageUnscaled(original, 0, 0)
		g.Dispose()
		Return newBitmap
	End Function

	Public Function DiffImage(sourceimgx As Object, sourceimgy As Object, Optional tolerance As Integer = 50) As Image
		Dim Width As Integer = 0
		Dim Height As Integer = 0
		Dim img1 As Image = Nothing
		Dim img2 As Image = Nothing
		If TypeOf sourceimgx Is String Then
			img1 = LoadUnlockedImage(sourceimgx)
		Else
			img1 = CType(sourceimgx, Image)
		End If
		If TypeOf sourceimgy Is String Then
			img2 = LoadUnlockedImage(sourceimgy)
		Else
			img2 = CType(sourceimgy, Image)
		End If

		Width = img1.Width
		Height = img1.Height
		Dim AspectRatio As Single = CSng(Width / Height)

		'convert two image to argb bitmaps.
		Dim oldBitmap As Bitmap = ConvertToARGB(CType(img1, Bitmap))
		' Both images become 32-bit ARGB so their locked buffers share the same 4-bytes-per-pixel
		' layout.
		Dim newBitmap As Bitmap = ConvertToARGB(CType(img2, Bitmap))

		'if img2 does not have the same size as img1, then resize it.
		If Not oldBitmap.Size.Equals(newBitmap.Size) Then newBitmap = ResizeImage(newBitmap, oldBitmap.Size, False)
		'create bitmap data
		Try
			Dim data As BitmapData = oldBitmap.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, oldBitmap.PixelFormat)
			Dim data2 As BitmapData = newBitmap.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.ReadWrite, oldBitmap.PixelFormat)
			Dim scan0 As IntPtr = data.Scan0
			Dim scan1 As IntPtr = data2.Scan0
			Dim blue As Integer = 1
			Dim green As Integer = 2
			Dim red As Integer = 0
			Dim alpha As Integer = 3
			Dim leftOver As Integer, rightOver As Integer

			'count the buffer size
			Dim length As Integer = data.Stride * Height
			Dim length2 As Integer = data2.Stride * Height

			'make two byte arrays to store the original pixel data.
			Dim Bytes As Byte() = New Byte(0 To length) {}
			Dim Bytes2 As Byte() = New Byte(0 To length) {}

			'copy the data from the bitmap to the byte arrays
			Marshal.Copy(scan0, Bytes, 0, length)
			Marshal.Copy(scan1, Bytes2, 0, length2)

			'begin to manipulate pixel data
			For i As Integer = 0 To length - 4 Step 4

				'left side is the left pixel in the 2 pixels.
				leftOver = CInt(Bytes(i + green))
				leftOver += CInt(Bytes(i + blue))
				leftOver += CInt(Bytes(i + red))

				'right side is the right pixel.
				rightOver = CInt(Bytes2(i + green))
				rightOver += CInt(Bytes2(i + blue))
				rightOver += CInt(Bytes2(i + red))

				' Alpha is forced opaque so the marked pixels show whatever the source alpha was.
				Bytes2(i + alpha) = 255

				'if the difference is larger than threshold, it is different
				If leftOver - rightOver > tolerance Then
					Bytes2(i + green) = 0
					Bytes2(i + blue) = 185
					Bytes2(i + red) = 255
				ElseIf rightOver - leftOver > tolerance Then
					Bytes2(i + green) = 255
					Bytes2(i + blue) = 0
					Bytes2(i + red) = 200
				Else

					'else, use the invert color
					Bytes2(i + green) = CByte(255 - Bytes2(i + green))
					Bytes2(i + blue) = CByte(255 - Bytes2(i + blue))
					Bytes2(i + red) = CByte(255 - Bytes2(i + red))
				End If
			Next

			' Results are written into the second bitmap, which is the one returned.
			Marshal.Copy(Bytes2, 0, scan1, length2)
			oldBitmap.UnlockBits(data)
			newBitmap.UnlockBits(data2)
			Return newBitmap
		Catch
			ConsWrite("There Was An Error", 0)
			Return Nothing
		End Try

	End Function

	Public Function ImagePercentDiff(img1 As Object, img2 As Object,
									 Optional IgnoreBackGround As Boolean = True) As Decimal
		' Returning Nothing from a Decimal function gives 0, so missing inputs and failed loads
		' both report 0.
		If IsNothing(img1) Or IsNothing(img2) Then Return Nothing

		Dim Total As Integer = 0
		Dim BGCount As Integer = 0
		Dim MatchCount As Integer = 0
		Dim DiffCount As Integer = 0

		Dim bBitMap1 As Bitmap = Nothing
		Dim bBitMap2 As Bitmap = Nothing
		If TypeOf img1 Is String Then
			bBitMap1 = LoadUnlockedImage(img1)
		Else
			bBitMap1 = CType(img1, Bitmap)
		End If
		If TypeOf img2 Is String Then
			bBitMap2 = LoadUnlockedImage(img2)
		Else
			bBitMap2 = CType(img2, Bitmap)
		End If
		If IsNothing(bBitMap1) Or IsNothing(bBitMap2) Then
			Return Nothing
		End If
		' Both images are scaled to fit 200x200 with their proportions kept, and only the
		' overlapping area is compared.
		bBitMap1 = ResizeImage(bBitMap1, New Size(200, 200))
		bBitMap2 = ResizeImage(bBitMap2, New Size(200, 200))

		Dim MinWidth As Integer = Math.Min(bBitMap1.Width, bBitMap2.Width)
		Dim MinHeight As Integer = Math.Min(bBitMap1.Height, bBitMap2.Height)
		Dim bBlendBitMap As New Bitmap(MinWidth, MinHeight)

		For Width As Integer = 0 To MinWidth - 1
			For Height As Integer = 0 To MinHeight - 1
				Total += 1
				' A pixel counts as background only when, in both images, it equals that image's
				' colour at (0,0) or at (1,1). Other pixels are matches only if their colours are
				' exactly equal.
				If (bBitMap1.GetPixel(Width, Height).Equals(bBitMap1.GetPixel(0, 0)) Or _
					bBitMap1.GetPixel(Width, Height).Equals(bBitMap1.GetPixel(1, 1))) And _
					(bBitMap2.GetPixel(Width, Height).Equals(bBitMap2.GetPixel(0, 0)) Or _
					 bBitMap2.GetPixel(Width, Height).Equals(bBitMap2.GetPixel(1, 1))) Then
					BGCount += 1
				ElseIf bBitMap1.GetPixel(Width, Height).Equals(bBitMap2.GetPixel(Width, Height)) Then
					MatchCount += 1
				Else
					DiffCount += 1
				End If
			Next
		Next
		bBitMap1.Dispose()
		bBitMap2.Dispose()

		Dim PercentBackGround As Decimal = CDec((BGCount * 100) / Total)
		Dim PercentMatch As Decimal = CDec((MatchCount * 100) / Total)
		Dim PercentDiff As Decimal = CDec((DiffCount * 100) / Total)

		' With no differing pixels the result is 100. This also prevents a division by zero when
		' every pixel is background and background is ignored.
		If PercentDiff = 0 Then
			Return 100
		End If

		' With Total 40000, BG 10000, Match 27000 and Diff 3000, ignoring background gives 90.
		' Otherwise the result is 37000*100/40000 = 92.5.
		If IgnoreBackGround Then
			Total = Total - BGCount
			Return CDec((MatchCount * 100) / Total)
		Else
			Return CDec(((BGCount + MatchCount) * 100) / Total)
		End If
	End Function

	Public Sub SetSQLState(sino As Boolean)
		SQLConnectionRunning = sino
	End Sub

	Public Function ExecuteNonQuery(dbname As String, cmd As Object) As Integer
		' SqlCount is shared with ExecuteQuery, so the 11th statement of either kind ends the
		' application before it runs.
		If DemoMode Then
			SqlCount += 1
			If SqlCount > 10 And DemoMode Then
				ConsWrite("Demo mode: max 10 Sql instructions. Generation aborted.", 0)
				ApplicationTerminate()
			End If
		End If
		SetSQLState(True)
		ExecuteNonQuery = 0
		dbname = UCase$(dbname)
		' The command is late-bound; the type of its connection picks the provider cast. A
		' transaction registered under the upper-cased database name is attached first. A
		' connection of none of the three types runs nothing and returns 0.
		If TypeOf cmd.connection Is SqlClient.SqlConnection Then
			If TransactionMSSQL.Contains(dbname) Then
				CType(cmd, SqlClient.SqlCommand).Transaction = CType(TransactionMSSQL(dbname), SqlTransaction)
			End If
			If SQLTraceOut Then
				ConsWrite(CType(cmd, SqlClient.SqlCommand).CommandText, 0)
			End If
			ExecuteNonQuery = CType(cmd, SqlClient.SqlCommand).ExecuteNonQuery
		End If
		If TypeOf cmd.connection Is OleDb.OleDbConnection Then
			If TransactionOLEDB.Contains(dbname) Then
				CType(cmd, OleDb.OleDbCommand).Transaction = CType(TransactionOLEDB(dbname), OleDbTransaction)
			End If
			If SQLTraceOut Then
				ConsWrite(CType(cmd, OleDb.OleDbCommand).CommandText, 0)
			End If
			ExecuteNonQuery = CType(cmd, OleDb.OleDbCommand).ExecuteNonQuery
		End If
		If TypeOf cmd.connection Is Odbc.OdbcConnection Then
			If TransactionODBC.Contains(dbname) Then
				CType(cmd, Odbc.OdbcCommand).Transaction = CType(TransactionODBC(dbname), OdbcTransaction)
			End If
			If SQLTraceOut Then
				ConsWrite(CType(cmd, Odbc.OdbcCommand).CommandText, 0)
			End If
			ExecuteNonQuery = CType(cmd, Odbc.OdbcCommand).ExecuteNonQuery
		End If
		' SQLConnectionRunning stays True only while the statement runs.
		SetSQLState(False)
	End Function

	Public Function ExecuteQuery(dbname As String, cmd As Object, ByRef ds As DataSet) As Integer
		' Uses the same shared SqlCount limit as ExecuteNonQuery.
		If DemoMode Then
			SqlCount += 1
			If SqlCount > 10 And DemoMode Then
				ConsWrite("Demo mode: max 10 Sql instructions. Generation aborted.", 0)
				ApplicationTerminate()
			End If
		End If
		SetSQLState(True)
		ExecuteQuery = 0
		dbname = UCase$(dbname)
		If TypeOf cmd.connection Is SqlClient.SqlConnection Then
			If TransactionMSSQL.Contains(dbname) Then
				CType(cmd, SqlClient.SqlCommand).Transaction = CType(TransactionMSSQL(dbname), SqlTransaction)
			End If
			If SQLTraceOut Then
				ConsWrite(CType(cmd, SqlClient.SqlCommand).CommandText, 0)
			End If
			' Each matching branch replaces ds with a newly filled DataSet; otherwise the caller's
			' ds is left unchanged.
			Dim da As New SqlClient.SqlDataAdapter(cmd)
			ds = New DataSet()
			da.Fill(ds)
		End If
		If TypeOf cmd.connection Is OleDb.OleDbConnection Then
			If TransactionOLEDB.Contains(dbname) Then
				CType(cmd, OleDb.OleDbCommand).Transaction = CType(TransactionOLEDB(dbname), OleDbTransaction)
			End If
			If SQLTraceOut Then
				ConsWrite(CType(cmd, OleDb.OleDbCommand).CommandText, 0)
			End If
			Dim da As New OleDb.OleDbDataAdapter(cmd)
			ds = New DataSet()
			da.Fill(ds)
		End If
		If TypeOf cmd.connection Is Odbc.OdbcConnection Then
			If TransactionODBC.Contains(dbname) Then
				CType(cmd, Odbc.OdbcCommand).Transaction = CType(TransactionODBC(dbname), OdbcTransaction)
			End If
			If SQLTraceOut Then
				ConsWrite(CType(cmd, Odbc.OdbcCommand).CommandText, 0)
			End If
			Dim da As New Odbc.OdbcDataAdapter(cmd)
			ds = New DataSet()
			da.Fill(ds)
		End If
		Try
			' The row count of the first table is returned. If there is no table, the error is
			' swallowed and 0 is returned.
			ExecuteQuery = ds.Tables(0).Rows.Count
		Catch
		End Try
		SetSQLState(False)
	End Function

End Class
