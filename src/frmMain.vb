' Reads y,x pairs from _train.csv in the temp folder, fits y = a*x + b by least squares through an
' SVD pseudo-inverse, and writes "a,b" to _result.csv there. ReadFile returns 1 on success, or 0
' when the input is absent or any step throws.
Imports System.IO
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Factorization
Imports MathNet.Numerics.LinearAlgebra.Double

Public Class frmMain
    Private Sub Regression1(num_data As Integer, x_data() As Double, y_data() As Double, ByRef a As Double, ByRef b As Double)
        ' Filled with 1 so column 1 stays the intercept column after column 0 receives x.
        Dim A_mat As Matrix(Of Double) = DenseMatrix.Create(num_data, 2, 1)
        Dim y_vec As Vector(Of Double) = DenseVector.Create(num_data, 0)
        Dim i As Integer
        For i = 0 To num_data - 1
            A_mat(i, 0) = x_data(i)
            y_vec(i) = y_data(i)
        Next

        ' A full SVD makes U num_data×num_data, so sigma must be num_data×2 for the product to
        ' conform.
        Dim svd_res As Svd(Of Double) = A_mat.Svd(True)

        Dim sigma As Matrix(Of Double) = DenseMatrix.Create(num_data, 2, 0)
        Dim j As Integer
        For j = 0 To 1
            ' Both singular values must be nonzero, which needs at least two rows with distinct x
            ' values.
            sigma(j, j) = 1 / svd_res.S(j)
        Next

        ' Pseudo-inverse V·Σ⁺·Uᵀ times y; points (x=1,y=3),(x=2,y=5) give a=2, b=1.
        Dim x_vec As Vector(Of Double) = svd_res.VT.Transpose * sigma.Transpose * svd_res.U.Transpose * y_vec
        a = x_vec(0)
        b = x_vec(1)
    End Sub

    Public Function ReadFile() As Integer
        ' ファイル名作成
        Dim tempdir As String = System.IO.Path.GetTempPath()
        If Microsoft.VisualBasic.Right(tempdir, 1) <> "\" Then
            tempdir += "\"
        End If
        Dim strFile As String = tempdir + "_train.csv"
        Dim strFileResult As String = tempdir + "_result.csv"
        If Not File.Exists(strFile) Then
            Return 0
        End If

        Dim x_data() As Double = Nothing
        Dim y_data() As Double = Nothing
        Dim num_data As Integer
        Dim a As Double
        Dim b As Double

        Dim reader As StreamReader = Nothing
        Try
            ' CSVファイルを開く
            reader = File.OpenText(strFile)
            Dim str As String
            str = reader.ReadLine()
            Dim row As Integer = 0
            Do Until str Is Nothing
                Dim buf() As String
                buf = str.Split(","c)

                ' Arrays grow one element per line; a line with fewer than two fields makes the
                ' parse throw, so 0 is returned.
                ReDim Preserve x_data(row), y_data(row)
                y_data(row) = Double.Parse(buf(0), Globalization.CultureInfo.InvariantCulture)
                x_data(row) = Double.Parse(buf(1), Globalization.CultureInfo.InvariantCulture)
                row += 1

                str = reader.ReadLine()
            Loop
            reader.Close()
            num_data = row

            ' 計算
            Regression1(num_data, x_data, y_data, a, b)

            ' 結果の書き込み
            Dim fileResult As StreamWriter = File.CreateText(strFileResult)
            ' Three decimals in invariant culture, so the example above writes "2.000,1.000".
            Dim str1 As String = a.ToString("F3", Globalization.CultureInfo.InvariantCulture) + "," + b.ToString("F3", Globalization.CultureInfo.InvariantCulture)
            fileResult.WriteLine(str1)
            fileResult.Close()

            Return 1

        Catch ex As Exception
            If reader IsNot Nothing Then reader.Close()
            Return 0
        End Try

    End Function

End Class
