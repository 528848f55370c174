' Holds the French message texts of the payment core as string constants, grouped by the component
' that reports them. From the internal-error group onward, most texts end with a four-digit code;
' the earlier ones have no code or place it differently. The module has no access modifier, so it
' is Friend and its constants can be used without qualification only inside this assembly.
Option Explicit On
Option Strict On

''' <summary>
''' Each constant is a compile-time literal. Code that shows or compares these texts works on the
''' string value, and since some constants share the same text, a message alone does not always tell
''' which constant produced it.
''' </summary>
Module modLangCitres
    Public Const gcBTE_MOTDEPASS_INVALIDE As String = "MOT DE PASSE INVALIDE."
    Public Const gcBTE_LOGIN_YES As String = "SERVEUR ACTIF"
    Public Const gcBTE_LOGIN_NO As String = "SERVEUR NON ACTIF, PAS RESPONSABLE"
    Public Const gcBTE_PAS_DE_JOURNEE As String = "OPERATION IMPOSSIBLE SANS JOURNEE OUVERTE"
    ''' <summary>
    ''' Unlike the coded texts further down, this number sits in parentheses instead of being the
    ''' final word.
    ''' </summary>
    Public Const gcBTE_DATE_OUVERTURE_INCORRECT As String = "DATE DE TRAVAIL DIFFERENTE DE LA DATE SYSTEME (1567)"
    Public Const gcBTE_PROJECT_NAME_LIMITATION As String = "ERREUR SE PRODUIT QUAND LE LOGICIEL EST UN DEMO."
    Public Const gcBTE_HOQ As String = "HOQ"
    'Erreurs Assoc'
    Public Const gcBTE_TICKET_INCONNUE As String = "TICKET INCONNUE"
    'Erreurs UdlHelper'
    Public Const gcBTE_IMPOSSIBLE_DE_CONNECT_DB As String = "IMPOSSIBLE DE SE CONNECTER A LA BASE DE DONNEE"
    Public Const gcBTE_IMPOSSIBLE_DE_CONNECT_REP As String = "IMPOSSIBLE DE SE CONNECTER A LA BASE DE DONNEE REPLICAT"
    Public Const gcBTE_UNKNOW_TRANSACTION As String = "TRANSACTION INCONNUE."
    Public Const gcBTE_TOTAL_TRANSACTION_ERROR As String = "ERREUR DANS TOTAL TRANSACTION"
    ''' <summary>
    ''' The BDXXXXX prefix is part of the literal text. Nothing in this module replaces it.
    ''' </summary>
    Public Const gcBTE_SQL_ERROR As String = "BDXXXXX : ERREUR DE BASE DE DONNEES , VERIFIER SI LA BASE DE DONNEES SQL EST EN FONCTION."
    Public Const gcBTE_BD_TICKET_NON_PAYE As String = "BDXXXXX : BASE DE DONNEES, TICKET NON PAYE."

    Public Const gcBTE_ERREUR_INCONNU As String = "ERREUR INCONNU SE TROUVANT DANS MW"
    '_______________________Format is: error description followed by 4 digit error code -----------
    Public Const gcBTE_ERREUR_INTERNE As String = "INTERNAL ERROR SE TROUVANT DANS PM0027 1447"
    '------------------------Format is: error description followed by 4 digit error code
    Public Const gcBTE_LOGIN_YES_REPLICAT As String = "SERVEUR REPLICAT EST ACTIF"
    ''' <summary>
    ''' From here the text and its code are separated by a single space, with the code as the final
    ''' word.
    ''' </summary>
    Public Const gcBTE_BASE_NOT_OK As String = "ERREUR BASE DE DONNEES 1078"
    Public Const gcBTE_BASE_NOT_OK_REP As String = "ERREUR BASE REPLICAT NON ACCESSIBLE 1502"
    Public Const gcBTE_JOINING_ERROR As String = "ERREUR LIEE AU JOINING 1456"
    Public Const gcBTE_SERVEUR_ERROR As String = "ERREUR SERVEUR SQL 1054"
    Public Const gcBTE_SERVEUR_REP_ERROR As String = "ERREUR DU SERVEUR REPLIQUE 1503"
    Public Const gcBTE_TICKET_DEJA_PAYE As String = "TICKET DEJA PAYE 1000"
    Public Const gcBTE_TICKET_DEJA_PAYE1 As String = "TICKET DEJA PAYE 1066"
    ''' <summary>
    ''' Same text as gcBTE_DEJA_PAYE, including the code. Changing one constant leaves the other as
    ''' it is.
    ''' </summary>
    Public Const gcBTE_TICKET_DEJA_PAYE2 As String = "TICKET DEJA PAYE 1086"
    Public Const gcBTE_TICKET_NON_PAYE As String = "TICKET NON PAYE 1313"
    ''' <summary>
    ''' Shares code 1064 with gcBTE_WORKSTATION_INVALIDE, though the wording differs.
    ''' </summary>
    Public Const gcBTE_NOM_POS_INVALIDE As String = "NOM DE POSTE INVALIDE 1064"
    Public Const gcBTE_BLOC_NON_ACTIF As String = "BLOC NON ACTIF 1074"
    Public Const gcBTE_BLOC_FERME As String = "BLOC FERME 1075"
    Public Const gcBTE_BLOC_DEJA_OUVERT As String = "BLOC DEJA OUVERT 1091"
    Public Const gcBTE_BLOC_NON_OUVERT As String = "BLOC NON OUVERT 1077"
    Public Const gcBTE_PAS_DE_SESSION_ACTIVE As String = "PAS DE SESSION ACTIVE 1090"
    ''' <summary>
    ''' The text reports a success, not an error, even though it sits among the error texts.
    ''' </summary>
    Public Const gcBTE_SESSION_FERMEE As String = "SESSION FERMEE AVEC SUCCES 1029"
    Public Const gcBTE_CHANGE_VALEUR_ERREUR As String = "ERREUR DE NOUVELLE VALEUR 1362"
    Public Const gcBTE_AUTO_INCONNUE As String = "MATRICULE INCONNUE 1530"
    Public Const gcBTE_GROUPBY_INVALIDE As String = "GROUPBY INVALIDE 1402"
    Public Const gcBTE_JOURNEE_FERMEE As String = "JOURNEE FERMEE 1092"
    Public Const gcBTE_SESSION_DEJA_FERMEE As String = "SESSION DEJA FERMEE 1032"
    ''' <summary>
    ''' The code keeps its leading zero because the whole value is a string.
    ''' </summary>
    Public Const gcBTE_MONTANT_PAYE_IDENTIQUE As String = "MONTANT DEJA PAYE 0509"
    ' Erreurs formes locales'
    Public Const gcBTE_VALEUR_NON_PERMISSE As String = "VALEUR NON PERMISE 1587"
    Public Const gcBTE_NUMERO_TROP_COURT As String = "NUMERO TROP COURT 1393"
    Public Const gcBTE_NUMERO_INCONNU As String = "NUMERO INCONNU 1395"
    Public Const gcBTE_NUMERO_NON_PERMISE As String = "NUMERO NON PERMISE 1377"
    Public Const gcBTE_APPUYER_PRENDRE As String = "APPUYER PRENDRE POUR FAIRE L'ENCAISSEMENT 0113"
    ''' <summary>
    ''' Same text as gcBTE_TICKET_DEJA_PAYE2.
    ''' </summary>
    Public Const gcBTE_DEJA_PAYE As String = "TICKET DEJA PAYE 1086"
    Public Const gcBTE_FACTURE_INCONNU As String = "FACTURE INCONNU 1025"
    Public Const gcBTE_CLIENT_INVALIDE As String = "CLIENT INVALIDE 1021"
    Public Const gcBTE_WORKSTATION_INVALIDE As String = "WORKSTATION INVALIDE 1064"
    Public Const gcBTE_MONTANT_INVALIDE As String = "MONTANT INVALIDE 1030"
    Public Const gcBTE_DEVISE_INCONNUE As String = "DEVISE INCONNUE 1186"
    Public Const gcBTE_ERREUR_TAUX As String = "ERREUR TAUX 1374"
    Public Const gcBTE_ERREUR_TAUX2 As String = "CONSULTER ERREUR LOG1 POUR DETAILS (ERREUR A LA LIGNE 1312)"
    ''' <summary>
    ''' This text and the two after it carry no numeric code.
    ''' </summary>
    Public Const gcBTE_ERREUR_QTE_CONCAT As String = "ERREUR DE QUANTITE, ELLE EST SOUVENT ZERO."
    Public Const gcBTE_MODE_DE_PAIEMENT_MANQUANT As String = "MODE DE PAIEMENT MANQUANT"
    Public Const gcBTE_MODE_CREDIT_INCONNU As String = "MODE CREDIT INCONNU"
    Public Const gcBTE_TABLE_KEY_SD_NULL As String = "SETKEY SUR L'INDEX DD NULL"
    Public Const gcBTE_TABLE_KEY_SI_NULL As String = "SETKEY SUR L'INDEX SI NULL"
    'Erreurs Proforma'
    Public Const gcBTE_00076_FACTURE_FERMEE As String = "TICKET DEJA FERMEE 0076"
    Public Const gcBTE_00095_ARTICLE_INCONNU_A_CE_GROUP As String = "IMPOSSIBLE DE TROUVER L'ARTICLE EN UTILISANT SON LID 0095"
    Public Const gcBTE_00108_IMPOSSIBLE_DE_FERMER_LA_FACTURE As String = "IMPOSSIBLE DE FERMER LA FACTURE 0108"
    Public Const gcBTE_00112_IMPOSSIBLE_DE_VRF_LA_FERMETURE_DE_LA_CLOTURE As String = "IMPOSSIBLE DE VERIFIER LA FERMETURE DE LA CLOTURE 0112"
    'DB error
    Public Const gcBTE_00323_DEADLOCK_ERROR As String = "DEADLOCK APPRIVOISE, ERREUR DE DB"

    'Erreurs foodMenu Number'
    Public Const gcBTE_00054_PAS_PERMIS_DE_FERMER As String = "FERMETURE OBLIGATOIRE PAR LE SERVEUR1 0054"
    ''' <summary>
    ''' The name's 00321 matches the text's suffix 0321.
    ''' </summary>
    Public Const gcBTE_00321_DB_ERROR As String = "ERROR DB REPLICATION REPORTING SERVICE 0321"
    ''' <summary>
    ''' The numbers in this name and the next one do not appear in their texts.
    ''' </summary>
    Public Const gcBTE_00001234_Error_DOC_TYPE As String = "ERROR DE DOC TYPE"
    Public Const gcBTE_00004455_PosNT_JOIN_ERROR As String = "ERREUR DE JOINING POS-NT"

End Module
