Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Partial Public Class CLS_FINIQUITO

    ''' <summary>
    ''' Runs the settlement formulario of the worker's parameters (ClaveFormulario, the same keys as
    ''' the payroll's) on the settlement's concepts, with the worker's balances, overtime and yearly
    ''' totals of the tables SetTablasCalculoFiniquito loaded. An unknown key shows a message and
    ''' leaves the concepts as they are.
    ''' </summary>
    Private Sub ProcesoCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal LiqPrestamos As Boolean)
        Dim F As Object
        Select Case gPARAMS02.ClaveFormulario.ToUpper.Trim
            Case "TALVITIA"
                F = New FORMULAS.CLS_TALVITIA_fin
            Case "GFX"
                F = New FORMULAS.CLS_FLAMENCO_fin
            Case "GFX_CV"
                F = New FORMULAS.CLS_FLAMENCO_CV_fin
            Case "ALLE_CV"
                F = New FORMULAS.CLS_WELDETEC_CV_fin
            Case "VELNENEX_CV"
                F = New FORMULAS.CLS_VELNENEX_CV_fin
            Case "CVCUN"
                F = New FORMULAS.CLS_WELREVO_fin
            Case "PAL"
                F = New FORMULAS.CLS_PALLADIUM_fin
            Case "LORVAVEX"
                F = New FORMULAS.CLS_LORVAVEX_fin
            Case "NASAF"
                F = New FORMULAS.CLS_NASAF_fin
            Case "BRISAVAN"
                F = New FORMULAS.CLS_BRISAVAN_fin
            Case "HYATTRM"
                F = New FORMULAS.CLS_HYATTrm_fin
            Case "ALLE"
                F = New FORMULAS.CLS_WELDETEC_fin
            Case "ROYAL"
                F = New FORMULAS.CLS_ROYAL_fin
            Case "DALVOBEX"
                F = New FORMULAS.CLS_DALVOBEX_fin
            Case "VELNENEX"
                F = New FORMULAS.CLS_VELNENEX_fin
            Case "MELVIZO"
                F = New FORMULAS.CLS_MELVIZO_fin
            Case "LORVEZA"
                F = New FORMULAS.CLS_LORVEZA_fin
            Case "LORVADEX"
                F = New FORMULAS.CLS_LORVADEX_fin
            Case "GARDAZO"
                F = New FORMULAS.CLS_GARDAZO_fin
            Case "DELPHI"
                F = New FORMULAS.CLS_NORBEREX_fin
            Case "RALMEDOR"
                F = New FORMULAS.CLS_RALMEDOR_fin
            Case "PELDADOR"
                F = New FORMULAS.CLS_PELDADOR_fin
            Case "REEF"
                F = New FORMULAS.CLS_REEF_fin
            Case "REEF28"
                F = New FORMULAS.CLS_REEF28_fin
            Case "MELRIVAN"
                F = New FORMULAS.CLS_MELRIVAN_fin
            Case "WELNOMEX"
                F = New FORMULAS.CLS_WELNOMEX_fin
            Case "ZENRANOR"
                F = New FORMULAS.CLS_ZENRANOR_fin
            Case "RSA"
                F = New FORMULAS.CLS_RSA_fin
            Case "BAHIA"
                F = New FORMULAS.CLS_BAHIA_fin
            Case "IXBEFEN"
                F = New FORMULAS.CLS_IXBEFEN_fin
            Case "VALMEVEL"
                F = New FORMULAS.CLS_VALMEVEL_fin
            Case "WELMEDEX"
                F = New FORMULAS.CLS_WELMEDEX_fin
            Case "DRYCLEAN"
                F = New FORMULAS.CLS_DRYCLEAN_fin
            Case "VALRERO"
                F = New FORMULAS.CLS_VALRERO_fin
            Case "TORVAVEX"
                F = New FORMULAS.CLS_TORVAVEX_fin
            Case "JALDETRO"
                F = New FORMULAS.CLS_JALDETRO_fin
            Case "TELVEDEX"
                F = New FORMULAS.CLS_TELVEDEX_fin
            Case "GARDARIO"
                F = New FORMULAS.CLS_GARDARIO_fin
            Case "SYVILIA"
                F = New FORMULAS.CLS_SYVILIA_fin
            Case "FENDAZO"
                F = New FORMULAS.CLS_FENDAZO_fin
            Case "JALSARA"
                F = New FORMULAS.CLS_JALSARA_fin
            Case "TALVIVEL"
                F = New FORMULAS.CLS_TALVIVEL_fin
            Case "LORVINOR"
                F = New FORMULAS.CLS_LORVINOR_fin
            Case "RESIDENCIAL"
                F = New FORMULAS.CLS_RESIDENCIAL_fin
            Case "SELTERA"
                F = New FORMULAS.CLS_SELTERA_fin
            Case "IXRALIO"
                F = New FORMULAS.CLS_IXRALIO_fin
            Case "SOLRADOR"
                F = New FORMULAS.CLS_SOLRADOR_fin
            Case "ALMEVEL"
                F = New FORMULAS.CLS_ALMEVEL_fin
            Case "CRYSTAL"
                F = New FORMULAS.CLS_CRYSTAL_fin
            Case "CRYSTAL_CIS"
                F = New FORMULAS.CLS_CRYSTAL_CIS_fin
            Case "CRYSTAL_CUN"
                F = New FORMULAS.CLS_CRYSTAL_CUN_fin
            Case "CRYSTAL_CUN2"
                F = New FORMULAS.CLS_CRYSTAL_CUN2_fin
            Case "RENBERO"
                F = New FORMULAS.CLS_RENBERO_fin
            Case "CRYSTAL_MOS"
                F = New FORMULAS.CLS_CRYSTAL_MOS_fin
            Case "PELRELIA"
                F = New FORMULAS.CLS_PELRELIA_fin
            Case "CRYSTAL_MELTANIA"
                F = New FORMULAS.CLS_CRYSTAL_MELTANIA_fin
            Case "CRYSTAL_PELTENO"
                F = New FORMULAS.CLS_CRYSTAL_PELTENO_fin
            Case "IXLEDOR"
                F = New FORMULAS.CLS_IXLEDOR_fin
            Case "CRYSTAL_LORRITOR"
                F = New FORMULAS.CLS_CRYSTAL_LORRITOR_fin
            Case "CRYSTAL_DRANORO"
                F = New FORMULAS.CLS_CRYSTAL_DRANORO_fin
            Case "CRYSTAL_SFO"
                F = New FORMULAS.CLS_CRYSTAL_SFO_fin
            Case "CRYSTAL_LANRANIA"
                F = New FORMULAS.CLS_CRYSTAL_LANRANIA_fin
            Case "CRYSTAL_VTA"
                F = New FORMULAS.CLS_CRYSTAL_VTA_fin
            Case "CRYSTAL_B2B"
                F = New FORMULAS.CLS_CRYSTAL_B2B_fin
            Case "DRATEREL"
                F = New FORMULAS.CLS_DRATEREL_fin
            Case "CRYSTAL_SHAM"
                F = New FORMULAS.CLS_CRYSTAL_SHAM_fin
            Case "CRYSTAL_BELVOTRA"
                F = New FORMULAS.CLS_CRYSTAL_BELVOTRA_fin
            Case "CRYSTAL_TALBEVIO"
                F = New FORMULAS.CLS_CRYSTAL_TALBEVIO_fin
            Case "DRATAVO"
                F = New FORMULAS.CLS_DRATAVO_fin
            Case "LORROREN"
                F = New FORMULAS.CLS_LORROREN_fin
            Case "CRYSTAL_INS"
                F = New FORMULAS.CLS_CRYSTAL_INS_fin
            Case "CRYSTAL_COL"
                F = New FORMULAS.CLS_CRYSTAL_COL_fin
            Case "RENVOTIX"
                F = New FORMULAS.CLS_RENVOTIX_fin
            Case "ELLAVO"
                F = New FORMULAS.CLS_ELLAVO_fin
            Case "VALVOVIA"
                F = New FORMULAS.CLS_VALVOVIA_fin
            Case "VELNOTRO"
                F = New FORMULAS.CLS_VELNOTRO_fin
            Case "TORLERA"
                F = New FORMULAS.CLS_TORLERA_fin
            Case "NOMINABASE"
                F = New FORMULAS.CLS_NOMINA_BASE_fin
            Case "ZENROZO"
                F = New FORMULAS.CLS_ZENROZO_fin
            Case "CBMAESTROS"
                F = New FORMULAS.CLS_CBMAESTROS_fin
            Case "BRIDANIA"
                F = New FORMULAS.CLS_BRIDANIA_fin
            Case "DISENO"
                F = New FORMULAS.CLS_DISENO_fin
            Case "DISENOS"
                F = New FORMULAS.CLS_DISENOS_fin
            Case "CYVEVIK"
                F = New FORMULAS.CLS_CYVEVIK_fin
            Case "OBMEVAN"
                F = New FORMULAS.CLS_OBMEVAN_fin
            Case "BELRETRO"
                F = New FORMULAS.CLS_BELRETRO_fin
            Case "TORMEVIO"
                F = New FORMULAS.CLS_TORMEVIO_fin
            Case "CRYSTAL_TORTANOR"
                F = New FORMULAS.CLS_CRYSTAL_TORTANOR_fin
            Case "PELRIRIO"
                F = New FORMULAS.CLS_PELRIRIO_fin
            Case "PM_BAQ"
                F = New FORMULAS.CLS_PM_BAQ_fin
            Case "PM_PELRIRIO"
                F = New FORMULAS.CLS_PM_PELRIRIO_fin
            Case "PM_NF"
                F = New FORMULAS.CLS_PM_NF_fin
            Case "CRYSTAL_CUN_CV"
                F = New FORMULAS.CLS_CRYSTAL_CUN_CV_fin
            Case "RENBERO_CV"
                F = New FORMULAS.CLS_RENBERO_CV_fin
            Case "CRYSTAL_VTA_CV"
                F = New FORMULAS.CLS_CRYSTAL_VTA_CV_fin
            Case "CRYSTAL_MELTANIA_CV"
                F = New FORMULAS.CLS_CRYSTAL_MELTANIA_CV_fin
            Case "CRYSTAL_DRANORO_027"
                F = New FORMULAS.CLS_CRYSTAL_DRANORO_027_fin
            Case "CRYSTAL_SFO_028"
                F = New FORMULAS.CLS_CRYSTAL_SFO_028_fin
            Case "CRYSTAL_CUN2_029"
                F = New FORMULAS.CLS_CRYSTAL_CUN2_029_fin
            Case "CRYSTAL_VTA_030"
                F = New FORMULAS.CLS_CRYSTAL_VTA_030_fin
            Case "RENBERO_031"
                F = New FORMULAS.CLS_RENBERO_031_fin
            Case "CRYSTAL_NORVALIX_032"
                F = New FORMULAS.CLS_CRYSTAL_NORVALIX_032_fin
            Case "CRYSTAL_SFO_504"
                F = New FORMULAS.CLS_CRYSTAL_SFO_504_fin
            Case "CRYSTAL_LORRITOR_505"
                F = New FORMULAS.CLS_CRYSTAL_LORRITOR_505_fin
            Case "CRYSTAL_CIS_506"
                F = New FORMULAS.CLS_CRYSTAL_CIS_506_fin
            Case "CRYSTAL_MELTANIA_507"
                F = New FORMULAS.CLS_CRYSTAL_MELTANIA_507_fin
            Case "CRYSTAL_LANRANIA_512"
                F = New FORMULAS.CLS_CRYSTAL_LANRANIA_512_fin
            Case "CRYSTAL_B2B_513"
                F = New FORMULAS.CLS_CRYSTAL_B2B_513_fin
            Case "DRATAVO_518"
                F = New FORMULAS.CLS_DRATAVO_518_fin
            Case "CRYSTAL_TORTANOR_523"
                F = New FORMULAS.CLS_CRYSTAL_TORTANOR_523_fin
            Case "CRYSTAL_DRANORO_550"
                F = New FORMULAS.CLS_CRYSTAL_DRANORO_550_fin
            Case "DRATEREL_514"
                F = New FORMULAS.CLS_DRATEREL_514_fin
            Case "PELRELIA_033"
                F = New FORMULAS.CLS_PELRELIA_033_fin
            Case "CRYSTAL_CUN_034"
                F = New FORMULAS.CLS_CRYSTAL_CUN_034_fin
            Case "CRYSTAL_SYTEFEN"
                F = New FORMULAS.CLS_CRYSTAL_SYTEFEN_fin
            Case "SOLTANEX"
                F = New FORMULAS.CLS_SOLTANEX_fin
            Case "BRISATIX"
                F = New FORMULAS.CLS_BRISATIX_fin
            Case "PELBENEX"
                F = New FORMULAS.CLS_PELBENEX_fin
            Case "NOMINABASESQL"
                F = New FORMULAS.CLS_NOMINA_BASE_fin_SQL
            Case Else
                MessageBox.Show("No Existe Fomulario del empleado : " & gPARAMS02.ClaveFormulario.Trim, "Calculo de Finiquito Abortado.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
        End Select
        F.ProcesarCalculoFiniquito(mTRABAJADOR, mPERIODO, mCONCEPTOS, CLS_SALDOS.GetTrabajadorSaldosToCalculo(mTRABAJADOR.Clave),
                                   CLS_TIEMPoEXTRA.GetTrabajadorTiempoExtraToCalculo(mTRABAJADOR.Clave),
                                   CLS_CONCEPTO.GetTrabajadorAnualesToCalculo(mTRABAJADOR.Clave), Me, LiqPrestamos)
    End Sub

End Class
End Namespace
