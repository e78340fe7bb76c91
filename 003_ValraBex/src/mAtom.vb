''' <summary>
''' Defines one record for each chemical element numbered 1 to 111, collects them in ascending
''' number order in AtomBase, and indexes them by symbol in AtomData. The module's shared
''' constructor fills the dictionary after all field initializers have run. So isAtomName and
''' AtomIndex can resolve a symbol on first use. AtomIndex returns a zero-based position that
''' matches the record's slot in AtomBase. LineName is a separate, fixed list of 21 labels.
''' </summary>
Public Module mAtom

    ''' <summary>
    ''' Each field pairs an element number with its symbol. The numbers run from 1 to 111 without
    ''' gaps, so each record's Index equals its position in AtomBase.
    ''' </summary>
    Public AtomH As cAtom = New cAtom(1, "H")
    Public AtomHe As cAtom = New cAtom(2, "He")
    Public AtomLi As cAtom = New cAtom(3, "Li")
    Public AtomBe As cAtom = New cAtom(4, "Be")
    Public AtomB As cAtom = New cAtom(5, "B")
    Public AtomC As cAtom = New cAtom(6, "C")
    Public AtomN As cAtom = New cAtom(7, "N")
    Public AtomO As cAtom = New cAtom(8, "O")
    Public AtomF As cAtom = New cAtom(9, "F")
    Public AtomNe As cAtom = New cAtom(10, "Ne")
    Public AtomNa As cAtom = New cAtom(11, "Na")
    Public AtomMg As cAtom = New cAtom(12, "Mg")
    Public AtomAl As cAtom = New cAtom(13, "Al")
    Public AtomSi As cAtom = New cAtom(14, "Si")
    Public AtomP As cAtom = New cAtom(15, "P")
    Public AtomS As cAtom = New cAtom(16, "S")
    Public AtomCl As cAtom = New cAtom(17, "Cl")
    Public AtomAr As cAtom = New cAtom(18, "Ar")
    Public AtomK As cAtom = New cAtom(19, "K")
    Public AtomCa As cAtom = New cAtom(20, "Ca")
    Public AtomSc As cAtom = New cAtom(21, "Sc")
    Public AtomTi As cAtom = New cAtom(22, "Ti")
    Public AtomV As cAtom = New cAtom(23, "V")
    Public AtomCr As cAtom = New cAtom(24, "Cr")
    Public AtomMn As cAtom = New cAtom(25, "Mn")
    Public AtomFe As cAtom = New cAtom(26, "Fe")
    Public AtomCo As cAtom = New cAtom(27, "Co")
    Public AtomNi As cAtom = New cAtom(28, "Ni")
    Public AtomCu As cAtom = New cAtom(29, "Cu")
    Public AtomZn As cAtom = New cAtom(30, "Zn")
    Public AtomGa As cAtom = New cAtom(31, "Ga")
    Public AtomGe As cAtom = New cAtom(32, "Ge")
    Public AtomAs As cAtom = New cAtom(33, "As")
    Public AtomSe As cAtom = New cAtom(34, "Se")
    Public AtomBr As cAtom = New cAtom(35, "Br")
    Public AtomKr As cAtom = New cAtom(36, "Kr")
    Public AtomRb As cAtom = New cAtom(37, "Rb")
    Public AtomSr As cAtom = New cAtom(38, "Sr")
    Public AtomY As cAtom = New cAtom(39, "Y")
    Public AtomZr As cAtom = New cAtom(40, "Zr")
    Public AtomNb As cAtom = New cAtom(41, "Nb")
    Public AtomMo As cAtom = New cAtom(42, "Mo")
    Public AtomTc As cAtom = New cAtom(43, "Tc")
    Public AtomRu As cAtom = New cAtom(44, "Ru")
    Public AtomRh As cAtom = New cAtom(45, "Rh")
    Public AtomPd As cAtom = New cAtom(46, "Pd")
    Public AtomAg As cAtom = New cAtom(47, "Ag")
    Public AtomCd As cAtom = New cAtom(48, "Cd")
    Public AtomIn As cAtom = New cAtom(49, "In")
    Public AtomSn As cAtom = New cAtom(50, "Sn")
    Public AtomSb As cAtom = New cAtom(51, "Sb")
    Public AtomTe As cAtom = New cAtom(52, "Te")
    Public AtomI As cAtom = New cAtom(53, "I")
    Public AtomXe As cAtom = New cAtom(54, "Xe")
    Public AtomCs As cAtom = New cAtom(55, "Cs")
    Public AtomBa As cAtom = New cAtom(56, "Ba")
    Public AtomLa As cAtom = New cAtom(57, "La")
    Public AtomCe As cAtom = New cAtom(58, "Ce")
    Public AtomPr As cAtom = New cAtom(59, "Pr")
    Public AtomNd As cAtom = New cAtom(60, "Nd")
    Public AtomPm As cAtom = New cAtom(61, "Pm")
    Public AtomSm As cAtom = New cAtom(62, "Sm")
    Public AtomEu As cAtom = New cAtom(63, "Eu")
    Public AtomGd As cAtom = New cAtom(64, "Gd")
    Public AtomTb As cAtom = New cAtom(65, "Tb")
    Public AtomDy As cAtom = New cAtom(66, "Dy")
    Public AtomHo As cAtom = New cAtom(67, "Ho")
    Public AtomEr As cAtom = New cAtom(68, "Er")
    Public AtomTm As cAtom = New cAtom(69, "Tm")
    Public AtomYb As cAtom = New cAtom(70, "Yb")
    Public AtomLu As cAtom = New cAtom(71, "Lu")
    Public AtomHf As cAtom = New cAtom(72, "Hf")
    Public AtomTa As cAtom = New cAtom(73, "Ta")
    Public AtomW As cAtom = New cAtom(74, "W")
    Public AtomRe As cAtom = New cAtom(75, "Re")
    Public AtomOs As cAtom = New cAtom(76, "Os")
    Public AtomIr As cAtom = New cAtom(77, "Ir")
    Public AtomPt As cAtom = New cAtom(78, "Pt")
    Public AtomAu As cAtom = New cAtom(79, "Au")
    Public AtomHg As cAtom = New cAtom(80, "Hg")
    Public AtomTl As cAtom = New cAtom(81, "Tl")
    Public AtomPb As cAtom = New cAtom(82, "Pb")
    Public AtomBi As cAtom = New cAtom(83, "Bi")
    Public AtomPo As cAtom = New cAtom(84, "Po")
    Public AtomAt As cAtom = New cAtom(85, "At")
    Public AtomRn As cAtom = New cAtom(86, "Rn")
    Public AtomFr As cAtom = New cAtom(87, "Fr")
    Public AtomRa As cAtom = New cAtom(88, "Ra")
    Public AtomAc As cAtom = New cAtom(89, "Ac")
    Public AtomTh As cAtom = New cAtom(90, "Th")
    Public AtomPa As cAtom = New cAtom(91, "Pa")
    Public AtomU As cAtom = New cAtom(92, "U")
    Public AtomNp As cAtom = New cAtom(93, "Np")
    Public AtomPu As cAtom = New cAtom(94, "Pu")
    Public AtomAm As cAtom = New cAtom(95, "Am")
    Public AtomCm As cAtom = New cAtom(96, "Cm")
    Public AtomBk As cAtom = New cAtom(97, "Bk")
    Public AtomCf As cAtom = New cAtom(98, "Cf")
    Public AtomEs As cAtom = New cAtom(99, "Es")
    Public AtomFm As cAtom = New cAtom(100, "Fm")
    Public AtomMd As cAtom = New cAtom(101, "Md")
    Public AtomNo As cAtom = New cAtom(102, "No")
    Public AtomLr As cAtom = New cAtom(103, "Lr")
    Public AtomRf As cAtom = New cAtom(104, "Rf")
    Public AtomDb As cAtom = New cAtom(105, "Db")
    Public AtomSg As cAtom = New cAtom(106, "Sg")
    Public AtomBh As cAtom = New cAtom(107, "Bh")
    Public AtomHs As cAtom = New cAtom(108, "Hs")
    Public AtomMt As cAtom = New cAtom(109, "Mt")
    Public AtomDs As cAtom = New cAtom(110, "Ds")
    Public AtomRg As cAtom = New cAtom(111, "Rg")

    ''' <summary>
    ''' This array must stay below the fields it lists, because module field initializers run in
    ''' textual order. If it were moved above them, it would be filled with Nothing. Because it is
    ''' in ascending order, AtomBase(a.Index) is a for every record.
    ''' </summary>
    Public AtomBase() As cAtom = {AtomH, AtomHe, AtomLi, AtomBe, AtomB, AtomC, AtomN, AtomO, AtomF,
AtomNe, AtomNa, AtomMg, AtomAl, AtomSi, AtomP, AtomS, AtomCl, AtomAr, AtomK, AtomCa, AtomSc, AtomTi, AtomV,
AtomCr, AtomMn, AtomFe, AtomCo, AtomNi, AtomCu, AtomZn, AtomGa, AtomGe, AtomAs, AtomSe, AtomBr,
AtomKr, AtomRb, AtomSr, AtomY, AtomZr, AtomNb, AtomMo, AtomTc, AtomRu, AtomRh, AtomPd, AtomAg,
AtomCd, AtomIn, AtomSn, AtomSb, AtomTe, AtomI, AtomXe, AtomCs, AtomBa, AtomLa, AtomCe, AtomPr,
AtomNd, AtomPm, AtomSm, AtomEu, AtomGd, AtomTb, AtomDy, AtomHo, AtomEr, AtomTm, AtomYb, AtomLu,
AtomHf, AtomTa, AtomW, AtomRe, AtomOs, AtomIr, AtomPt, AtomAu, AtomHg, AtomTl, AtomPb, AtomBi,
AtomPo, AtomAt, AtomRn, AtomFr, AtomRa, AtomAc, AtomTh, AtomPa, AtomU, AtomNp, AtomPu, AtomAm,
AtomCm, AtomBk, AtomCf, AtomEs, AtomFm, AtomMd, AtomNo, AtomLr, AtomRf, AtomDb, AtomSg, AtomBh,
AtomHs, AtomMt, AtomDs, AtomRg}

    ''' <summary>
    ''' Keys are element symbols compared by the default comparer, which is case-sensitive and
    ''' exact. So "Fe" is found, but "fe" or "Fe " is not.
    ''' </summary>
    Public AtomData As New Dictionary(Of String, cAtom)
    ''' <summary>
    ''' This evaluates to 111 because it is initialized after AtomBase. Valid indexes into AtomBase
    ''' run from 0 to AtomMax - 1.
    ''' </summary>
    Public AtomMax As Integer = AtomBase.Length
    ''' <summary>
    ''' Reports whether Name is a key in AtomData.
    ''' </summary>
    Public Function isAtomName(Name As String) As Boolean
        Try
            ' The dictionary indexer throws KeyNotFoundException for an unknown symbol and
            ' ArgumentNullException for Nothing. Either exception skips the Return True.
            Dim A As cAtom = AtomData(Name)
            ' On any exception, the empty Catch swallows it and control reaches End Function. The
            ' function then returns the Boolean default, False.
            Return True
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' Maps a symbol to its zero-based position in AtomBase using the same dictionary lookup as
    ''' isAtomName.
    ''' </summary>
    Public Function AtomIndex(Name As String) As Integer
        Try
            Dim A As cAtom = AtomData(Name)
            ' Worked example: "Fe" resolves to the record with Atom 26, so the result is 26 - 1 =
            ' 25.
            Return A.Index
        Catch ex As Exception
            ' Unknown, misspelled or Nothing names all return -1, so callers can test for a
            ' negative result instead of catching exceptions.
            Return (-1)
        End Try

    End Function

    ''' <summary>
    ''' Holds 21 labels at positions 0 to 20.
    ''' </summary>
    Public LineName() As String = {"Ka1", "Ka2", "Kb1", "Kb13", "Kb3", "Kb2", "Lb3", "Lb4", "Lg3", "Lg2", "Lg23", "Lb1", "Le", "Lg1", "Lg6",
    "La1", "Lb2", "La2", "Lb5", "Lb6", "Ll"}
    ''' <summary>
    ''' This is the module's shared constructor. It runs once, before the first use of a module
    ''' member and after every field initializer, so AtomBase is already populated when the loop
    ''' reads it.
    ''' </summary>
    Sub New()
        For Each a As cAtom In AtomBase
            ' Dictionary.Add throws on a duplicate key, so every symbol in AtomBase must be
            ' distinct. That is true of the listed symbols.
            AtomData.Add(a.Name, a)
        Next
    End Sub
End Module

''' <summary>
''' An element record holding its number, its symbol and its zero-based index.
''' </summary>
Public Class cAtom
    Public Atom As Integer
    Public Name As String
    Public Index As Integer
    Public Sub New(Atom As Integer, Name As String)
        Me.Atom = Atom
        Me.Name = Name
        ' Index is derived once, at construction, as Atom - 1; for example, H with Atom 1 gets
        ' Index 0. Because the fields are public and writable, changing Atom afterwards does not
        ' update Index.
        Me.Index = Atom - 1
    End Sub
End Class
