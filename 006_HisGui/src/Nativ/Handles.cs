// Opaque handles of 006's former native half: a pointer to one of these types is the IntPtr of a
// GCHandle on a managed object (a string list, a filter info list, an exception); nothing
// dereferences them. The dialogs themselves are managed code now and hold no such pointer.
#pragma warning disable IDE1006
public struct StringBuffer { }
public struct InfoBuffer { }
public struct CAI_Exception { }
public struct CHIS_FilterDlg { }
public struct CAI_SucheArtikelDlg { }
