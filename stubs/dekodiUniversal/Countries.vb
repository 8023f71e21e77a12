' Replacement for the country table of the maker's shared library dekodiUniversal: ISO 3166-1
' country codes (alpha-3 to alpha-2).

Namespace dekodiUniversal.Countries

    ''' <summary>A country with its ISO 3166-1 codes.</summary>
    Public Class Country

        Friend Sub New(Alpha3 As String, Alpha2 As String)
            CountryIsoCode3166Alpha3 = Alpha3
            CountryIsoCode3166Alpha2 = Alpha2
        End Sub

        ''' <summary>Two-letter code, e.g. "DE".</summary>
        Public ReadOnly Property CountryIsoCode3166Alpha2 As String

        ''' <summary>Three-letter code, e.g. "DEU".</summary>
        Public ReadOnly Property CountryIsoCode3166Alpha3 As String

    End Class

    ''' <summary>The countries of ISO 3166-1.</summary>
    Public Class Countries

        ''' <summary>Each entry: the alpha-3 code followed by the alpha-2 code.</summary>
        Private Const IsoCodes As String =
            "ABWAW AFGAF AGOAO AIAAI ALAAX ALBAL ANDAD AREAE ARGAR ARMAM ASMAS ATAAQ ATFTF ATGAG AUSAU AUTAT AZEAZ BDIBI BELBE BENBJ " &
            "BESBQ BFABF BGDBD BGRBG BHRBH BHSBS BIHBA BLMBL BLRBY BLZBZ BMUBM BOLBO BRABR BRBBB BRNBN BTNBT BVTBV BWABW CAFCF CANCA " &
            "CCKCC CHECH CHLCL CHNCN CIVCI CMRCM CODCD COGCG COKCK COLCO COMKM CPVCV CRICR CUBCU CUWCW CXRCX CYMKY CYPCY CZECZ DEUDE " &
            "DJIDJ DMADM DNKDK DOMDO DZADZ ECUEC EGYEG ERIER ESHEH ESPES ESTEE ETHET FINFI FJIFJ FLKFK FRAFR FROFO FSMFM GABGA GBRGB " &
            "GEOGE GGYGG GHAGH GIBGI GINGN GLPGP GMBGM GNBGW GNQGQ GRCGR GRDGD GRLGL GTMGT GUFGF GUMGU GUYGY HKGHK HMDHM HNDHN HRVHR " &
            "HTIHT HUNHU IDNID IMNIM INDIN IOTIO IRLIE IRNIR IRQIQ ISLIS ISRIL ITAIT JAMJM JEYJE JORJO JPNJP KAZKZ KENKE KGZKG KHMKH " &
            "KIRKI KNAKN KORKR KWTKW LAOLA LBNLB LBRLR LBYLY LCALC LIELI LKALK LSOLS LTULT LUXLU LVALV MACMO MAFMF MARMA MCOMC MDAMD " &
            "MDGMG MDVMV MEXMX MHLMH MKDMK MLIML MLTMT MMRMM MNEME MNGMN MNPMP MOZMZ MRTMR MSRMS MTQMQ MUSMU MWIMW MYSMY MYTYT NAMNA " &
            "NCLNC NERNE NFKNF NGANG NICNI NIUNU NLDNL NORNO NPLNP NRUNR NZLNZ OMNOM PAKPK PANPA PCNPN PERPE PHLPH PLWPW PNGPG POLPL " &
            "PRIPR PRKKP PRTPT PRYPY PSEPS PYFPF QATQA REURE ROURO RUSRU RWARW SAUSA SDNSD SENSN SGPSG SGSGS SHNSH SJMSJ SLBSB SLESL " &
            "SLVSV SMRSM SOMSO SPMPM SRBRS SSDSS STPST SURSR SVKSK SVNSI SWESE SWZSZ SXMSX SYCSC SYRSY TCATC TCDTD TGOTG THATH TJKTJ " &
            "TKLTK TKMTM TLSTL TONTO TTOTT TUNTN TURTR TUVTV TWNTW TZATZ UGAUG UKRUA UMIUM URYUY USAUS UZBUZ VATVA VCTVC VENVE VGBVG " &
            "VIRVI VNMVN VUTVU WLFWF WSMWS YEMYE ZAFZA ZMBZM ZWEZW"

        Private ReadOnly _Countries As New List(Of Country)

        Public Sub New()
            For Each Entry As String In IsoCodes.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                _Countries.Add(New Country(Entry.Substring(0, 3), Entry.Substring(3, 2)))
            Next
        End Sub

        ''' <summary>
        ''' The country with this ISO alpha-3 or alpha-2 code (case ignored, blanks trimmed), or
        ''' Nothing when the code is unknown.
        ''' </summary>
        Public Function FindByCountryCode(Code As String) As Country
            If Code Is Nothing Then Return Nothing
            Dim Wanted As String = Code.Trim.ToUpperInvariant
            Return _Countries.FirstOrDefault(Function(c) c.CountryIsoCode3166Alpha3 = Wanted OrElse c.CountryIsoCode3166Alpha2 = Wanted)
        End Function

    End Class

End Namespace
