Imports System.Collections.ObjectModel
''' <summary>
''' Parete o solaio: superfici per orientamento (0 a 8), dati termici, strati, dati acustici e
''' contatto con il terreno.
''' </summary>
Public Class ClsParete
    ''' <summary>
    ''' The climate given at construction; Clone keeps this same reference, so a copy and its
    ''' original share one climate.
    ''' </summary>
    Private clima As ClsClima
    ''' <summary>
    ''' Area per orientation, indices 0 to 8; the default Item property reads and writes it, and
    ''' AreaTot adds it up.
    ''' </summary>
    Private mArea(0 To 8) As Double

    Public tipoDato As Byte
    Public descr As String
    Public descrDett As String
    Public cat As String
    Public azienda As String
    Public file As String
    Public Orient As Integer
    Public Spess As Double 'Spessore (m)
    Public MassaSup As Double 'Massa superficiale (kg/m²)
    Public U As Double 'Trasmittanza (W/m²K)
    Public ChiInt As Double
    Public ChiEst As Double
    Public IndPte As Byte
    Public IndCol As Byte
    Public Alpha As Double
    Public Eps As Double
    Public Yie As Double
    Public YieEst As Double
    Public bIrr As Byte = 1
    Public bChius As Byte
    Public BsupE As Byte = 4
    Public BsupI As Byte
    Public indDB As Integer
    Public indSpess As Integer

    Public materiali As New Collection(Of ClsMateriale)
    Public acu As New ClsAcustica
    Public condSup As New ClsCondSup

    ''' <summary>
    ''' Superficie (m²) nell'orientamento orient, da 0 a 8.
    ''' </summary>
    Default Public Property Item(ByVal orient As Integer) As Double
        Get
            ' An orientation outside 0 to 8 throws IndexOutOfRangeException, on read and on write
            ' alike.
            Return mArea(orient)
        End Get
        Set(ByVal value As Double)
            mArea(orient) = value
        End Set
    End Property

    Public ReadOnly Property AreaTot As Double
        Get
            Dim somma As Double = 0.0
            ' Sums all nine orientations: with only Item(1) = 20 set, as on the wall of the
            ' example module, the total is 20 m².
            For indOrient As Integer = 0 To 8
                somma += mArea(indOrient)
            Next
            Return somma
        End Get
    End Property

    Public Function Clone() As ClsParete
        ' MemberwiseClone copies value fields and string references but leaves arrays and objects
        ' shared, so the steps below give the copy its own area array, layer list, acoustic data
        ' and surface conditions.
        Dim copia As ClsParete = CType(MemberwiseClone(), ClsParete)
        With copia
            .mArea = CType(mArea.Clone, Double())
            .materiali = New Collection(Of ClsMateriale)
            For Each mat As ClsMateriale In materiali
                ' Each layer is cloned, so changing a copy's layers leaves the original's
                ' untouched.
                .materiali.Add(mat.Clone)
            Next
            .acu = acu.Clone
            ' A new ClsCondSup, whose controTerra is then replaced by a clone of the original's so
            ' that the two walls do not share it.
            .condSup = New ClsCondSup
            .condSup.controTerra = condSup.controTerra.clone
        End With
        Return copia
    End Function

    Public Sub New(ByRef cli As ClsClima)
        clima = cli
    End Sub
End Class

''' <summary>
''' Dati acustici della parete. Item(0) è il dato aggiuntivo salvato in datoAdd.
''' </summary>
Public Class ClsAcustica
    Public Rw As Double
    Public Lnw As Double
    Public DeltaLw As Double
    Public DeltaRw As Double
    Public RigDin As Double
    Public TipoDeltaL As Byte
    Public TipoDeltaR As Byte
    Public descrMatRes As String
    ''' <summary>
    ''' One element only: Item accepts index 0 alone, and any other index throws.
    ''' </summary>
    Private mDatoAdd(0) As Double

    Default Public Property Item(ByVal Index As Integer) As Double
        Get
            Return mDatoAdd(Index)
        End Get
        Set(ByVal value As Double)
            mDatoAdd(Index) = value
        End Set
    End Property

    Public Function Clone() As ClsAcustica
        Dim copia As ClsAcustica = CType(MemberwiseClone(), ClsAcustica)
        ' The array is copied so that writing Item(0) on the copy leaves the original's value
        ' alone.
        copia.mDatoAdd = CType(mDatoAdd.Clone, Double())
        Return copia
    End Function
End Class

''' <summary>
''' Condizioni della superficie: il contatto con il terreno.
''' </summary>
Public Class ClsCondSup
    Public controTerra As New clsControTerra
End Class
