/*
 * Wraps a native CAI_DrareFen record in a managed class. Static factories ask Module1 for a native
 * pointer, using ISShopsColl() as the collection, and wrap whatever comes back. Instance methods
 * expose the record's settings as getters and setters. Each parameterless getter forwards to an
 * overload with false as its extra argument, and each one-argument setter forwards to an overload
 * with true. Construction always runs init() first, and disposal runs jyv() on both the disposing
 * and finalizing paths before handing off to MDL_WrapperBase.Dispose.
 */
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.ExceptionServices;
using System.Security.Permissions;


namespace MiroRo.DrareFen
{
	public partial class AI_DrareFen : MiroRo.MDL_WrapperBase
	{
		
		/// <summary>
		/// init() sets this flag to true. The pointer-taking constructor sets it to false when it
		/// adopts a non-null pointer, so instances from getObject with a found record carry false.
		/// </summary>
		protected bool m_bPtrToDelete;
		
		/// <summary>
		/// Null after init(); it becomes non-null only when the private constructor receives a
		/// non-null pointer.
		/// </summary>
		unsafe private CAI_DrareFen* m_pDrareFen;
		
		/// <summary>
		/// Private so that only the factories in this class can wrap a native pointer; getObject
		/// reaches it only after checking the pointer for null.
		/// </summary>
		unsafe private AI_DrareFen(CAI_DrareFen* pDrareFen)
		{
			// Stays false only if init() or the assignments throw; the finally block uses it to
			// tell a half-built object from a finished one.
			bool bConstructed = false;
			try
			{
				// init() must run before the pointer check. A null pDrareFen then still leaves the
				// ownership flag and the null pointer that init() sets.
				init();
				if (pDrareFen == null)
				{
					// A null pointer is not an error here: the object keeps init()'s state, a null
					// pointer with the flag set to true, and counts as constructed.
					bConstructed = true;
				}
				else
				{
					// Adopts the caller's pointer and clears the flag that init() had set. The two
					// assignments must come after init(), or init() would overwrite them with null
					// and true.
					this.m_pDrareFen = pDrareFen;
					this.m_bPtrToDelete = false;
					bConstructed = true;
				}
			}
			finally
			{
				// Reached only when an exception escaped the try. The base class then releases
				// partial state directly through base.Dispose(true), which skips this class's
				// override and so skips jyv().
				if (!bConstructed)
				{
					base.Dispose(true);
				}
			}
		}
		
		/// <summary>
		/// Disposing-path cleanup. It calls the same jyv() that the finalizing branch of Dispose
		/// calls directly, so both paths do the same native-side work.
		/// </summary>
		private void DisposeManaged()
		{
			jyv();
		}
		
		protected void DisposeMembers()
		{
		}
		
		/// <summary>
		/// Static and uncached: each read calls Module1.cxg() again, so two reads can differ if the
		/// underlying value changes.
		/// </summary>
		public static int LenShopNummer
		{
			get
			{
				int result = global::Module1.cxg();
				return result;
			}
		}
		
		public static AI_DrareFen[] getObjList()
		{
			// Default listing sorts by SortModus.sort_nr (value 1), with false as the second
			// argument.
			AI_DrareFen[] result = AI_DrareFen.getObjList(AI_DrareFen.SortModus.sort_nr, false);
			return result;
		}
		
		/// <summary>
		/// bRefresh is passed straight to the native lookup together with the collection from
		/// ISShopsColl(). The method never returns null: a missing record still yields an instance.
		/// </summary>
		unsafe public static AI_DrareFen getObject(int lNo, [MarshalAs(UnmanagedType.U1)] bool bRefresh)
		{
			AI_DrareFen result;
			// Looks up record lNo in the shops collection; a null result means no native record
			// was returned for that number.
			CAI_DrareFen* ptr = global::Module1.imx(global::Module1.ISShopsColl(), lNo, bRefresh);
			if (ptr != null)
			{
				// Wraps the found pointer. Through the private constructor the flag ends up false.
				result = new AI_DrareFen(ptr);
			}
			else
			{
				// Fallback for a missing record. Callers get an object rather than null, so they
				// cannot use a null check to detect that lNo was not found.
				result = new AI_DrareFen();
			}
			return result;
		}
		
		public static AI_DrareFen getObject(int lNo)
		{
			// Same as getObject(lNo, false): no refresh is requested.
			AI_DrareFen result = AI_DrareFen.getObject(lNo, false);
			return result;
		}
		
		public int getShopNr()
		{
			// Pattern for every parameterless getter below: the result comes from the overload of
			// the same name, called with false appended.
			int result = this.getShopNr(false);
			return result;
		}
		
		public string getName1()
		{
			string result = this.getName1(false);
			return result;
		}
		
		public string getName2()
		{
			string result = this.getName2(false);
			return result;
		}
		
		public string getKurztext()
		{
			string result = this.getKurztext(false);
			return result;
		}
		
		public string getFromEMail()
		{
			string result = this.getFromEMail(false);
			return result;
		}
		
		public string getBCCEMail()
		{
			string result = this.getBCCEMail(false);
			return result;
		}
		
		public string getMailServer()
		{
			string result = this.getMailServer(false);
			return result;
		}
		
		public string getMailUser()
		{
			string result = this.getMailUser(false);
			return result;
		}
		
		public string getMailPW()
		{
			string result = this.getMailPW(false);
			return result;
		}
		
		public int getMailPort()
		{
			int result = this.getMailPort(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getMailSSL()
		{
			bool result = this.getMailSSL(false);
			return result;
		}
		
		public string getFiliale()
		{
			string result = this.getFiliale(false);
			return result;
		}
		
		public string getLagerFil()
		{
			string result = this.getLagerFil(false);
			return result;
		}
		
		public string getRetourFil(string strFirma)
		{
			// Two getRetourFil forms exist: this one passes a company string through to the
			// overload, and the next omits it. Both pass false.
			string result = this.getRetourFil(strFirma, false);
			return result;
		}
		
		public string getRetourFil()
		{
			string result = this.getRetourFil(false);
			return result;
		}
		
		public int getVS_StatExp()
		{
			int result = this.getVS_StatExp(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVS_StatPDF()
		{
			// The underlying overload returns a number here, not a bool. Any nonzero value maps to
			// true, so 2 and 1 both give true and only 0 gives false.
			bool result = this.getVS_StatPDF(false) != 0;
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVS_StatTotal()
		{
			// Same conversion as getVS_StatPDF: nonzero becomes true, zero becomes false.
			bool result = this.getVS_StatTotal(false) != 0;
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSStatPsiv()
		{
			// Unlike getVS_StatPDF and getVS_StatTotal, this overload already yields a bool, so no
			// comparison is needed.
			bool result = this.getVSStatPsiv(false);
			return result;
		}
		
		public string getVSStatDVZ()
		{
			string result = this.getVSStatDVZ(false);
			return result;
		}
		
		public string getVSStatFTP()
		{
			string result = this.getVSStatFTP(false);
			return result;
		}
		
		public int getVSStatPort()
		{
			int result = this.getVSStatPort(false);
			return result;
		}
		
		public string getVSStatRDVZ()
		{
			string result = this.getVSStatRDVZ(false);
			return result;
		}
		
		public string getVSStatPDF()
		{
			string result = this.getVSStatPDF(false);
			return result;
		}
		
		public string getVSStatUser()
		{
			string result = this.getVSStatUser(false);
			return result;
		}
		
		public string getVSStatPwd()
		{
			string result = this.getVSStatPwd(false);
			return result;
		}
		
		public string getVSStatTrigger()
		{
			string result = this.getVSStatTrigger(false);
			return result;
		}
		
		public int getVSStatSecure()
		{
			int result = this.getVSStatSecure(false);
			return result;
		}
		
		public string getVSStatFingerprint()
		{
			string result = this.getVSStatFingerprint(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSRechYes()
		{
			bool result = this.getVSRechYes(false);
			return result;
		}
		
		public int getVSRechCpy()
		{
			int result = this.getVSRechCpy(false);
			return result;
		}
		
		public int getVSRckCpy()
		{
			int result = this.getVSRckCpy(false);
			return result;
		}
		
		public string getVSRechnung()
		{
			string result = this.getVSRechnung(false);
			return result;
		}
		
		public string getVSRech2()
		{
			string result = this.getVSRech2(false);
			return result;
		}
		
		public string getVSLiefSch()
		{
			string result = this.getVSLiefSch(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSPDFRech()
		{
			bool result = this.getVSPDFRech(false);
			return result;
		}
		
		public int getVSLaufZettel()
		{
			int result = this.getVSLaufZettel(false);
			return result;
		}
		
		public int getVSZahlZiel()
		{
			int result = this.getVSZahlZiel(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSImpOhneZuordnung()
		{
			bool result = this.getVSImpOhneZuordnung(false);
			return result;
		}
		
		public int getVSImpArt()
		{
			int result = this.getVSImpArt(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSImpMitFil()
		{
			bool result = this.getVSImpMitFil(false);
			return result;
		}
		
		public int getVSImpErzeugRech()
		{
			int result = this.getVSImpErzeugRech(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSImpErzeugRechNurBezahlt()
		{
			bool result = this.getVSImpErzeugRechNurBezahlt(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSImpErzeugRechNurLager()
		{
			bool result = this.getVSImpErzeugRechNurLager(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSImpErzeugRechDezentral()
		{
			bool result = this.getVSImpErzeugRechDezentral(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSImpErzeugRechAdrCheck()
		{
			bool result = this.getVSImpErzeugRechAdrCheck(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSImpDruckRech()
		{
			bool result = this.getVSImpDruckRech(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSImpDruckLaufz()
		{
			bool result = this.getVSImpDruckLaufz(false);
			return result;
		}
		
		public string getVSPlattform()
		{
			string result = this.getVSPlattform(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSNoImpRet()
		{
			bool result = this.getVSNoImpRet(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getVSNoDZV()
		{
			bool result = this.getVSNoDZV(false);
			return result;
		}
		
		public string getVSDTVKst()
		{
			string result = this.getVSDTVKst(false);
			return result;
		}
		
		public string getVSDTVKto()
		{
			string result = this.getVSDTVKto(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getSchuheDE()
		{
			bool result = this.getSchuheDE(false);
			return result;
		}
		
		public string getOR_Firma()
		{
			string result = this.getOR_Firma(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getDorraTor()
		{
			bool result = this.getDorraTor(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool getMaster24()
		{
			bool result = this.getMaster24(false);
			return result;
		}
		
		public string getTradeXId()
		{
			string result = this.getTradeXId(false);
			return result;
		}
		
		public string getTXImpDVZ()
		{
			string result = this.getTXImpDVZ(false);
			return result;
		}
		
		public TypFremdPapiere getVSTypFremdPapiere()
		{
			// Returns the enum as the overload gives it. A numeric value outside the declared
			// members would still come back as a TypFremdPapiere, since C# enums do not check
			// their range.
			AI_DrareFen.TypFremdPapiere result = this.getVSTypFremdPapiere(false);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setLagerFil(string strFil)
		{
			// Pattern for every one-argument setter below: it forwards to the overload of the same
			// name with true appended and returns that overload's bool result.
			bool result = this.setLagerFil(strFil, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setRetourFil(string strFil)
		{
			bool result = this.setRetourFil(strFil, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setFromEMail(string strText)
		{
			bool result = this.setFromEMail(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setBCCEMail(string strText)
		{
			bool result = this.setBCCEMail(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setMailServer(string strText)
		{
			bool result = this.setMailServer(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setMailUser(string strText)
		{
			bool result = this.setMailUser(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setMailPW(string strText)
		{
			bool result = this.setMailPW(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setMailPort(int iPort)
		{
			bool result = this.setMailPort(iPort, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setMailSSL([MarshalAs(UnmanagedType.U1)] bool bSSL)
		{
			bool result = this.setMailSSL(bSSL, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVS_StatExp(int iVS_StatExp)
		{
			bool result = this.setVS_StatExp(iVS_StatExp, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVS_StatPDF([MarshalAs(UnmanagedType.U1)] bool bVS_StatPDF)
		{
			// The setter takes a bool, while the matching getter reads a number and treats nonzero
			// as true.
			bool result = this.setVS_StatPDF(bVS_StatPDF, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVS_StatTotal([MarshalAs(UnmanagedType.U1)] bool bVS_StatTotal)
		{
			bool result = this.setVS_StatTotal(bVS_StatTotal, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatPsiv([MarshalAs(UnmanagedType.U1)] bool bVSStatPsiv)
		{
			bool result = this.setVSStatPsiv(bVSStatPsiv, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatDVZ(string strText)
		{
			bool result = this.setVSStatDVZ(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatFTP(string strText)
		{
			bool result = this.setVSStatFTP(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatPort(int iVSStat)
		{
			bool result = this.setVSStatPort(iVSStat, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatRDVZ(string strText)
		{
			bool result = this.setVSStatRDVZ(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatPDF(string strText)
		{
			bool result = this.setVSStatPDF(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatUser(string strText)
		{
			bool result = this.setVSStatUser(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatPwd(string strText)
		{
			bool result = this.setVSStatPwd(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatTrigger(string strText)
		{
			bool result = this.setVSStatTrigger(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatSecure(int iVSStat)
		{
			bool result = this.setVSStatSecure(iVSStat, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSStatFingerprint(string strText)
		{
			bool result = this.setVSStatFingerprint(strText, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSRechYes([MarshalAs(UnmanagedType.U1)] bool bDefaultUeberschreiben)
		{
			bool result = this.setVSRechYes(bDefaultUeberschreiben, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSRechnung(string str)
		{
			bool result = this.setVSRechnung(str, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSRech2(string str)
		{
			bool result = this.setVSRech2(str, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSLiefSch(string str)
		{
			bool result = this.setVSLiefSch(str, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSRechCpy(int iAnz)
		{
			bool result = this.setVSRechCpy(iAnz, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSRckCpy(int iAnz)
		{
			bool result = this.setVSRckCpy(iAnz, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSPDFRech([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSPDFRech(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSLaufZettel(int iModus)
		{
			bool result = this.setVSLaufZettel(iModus, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSZahlZiel(int iAnzTage)
		{
			bool result = this.setVSZahlZiel(iAnzTage, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSImpOhneZuordnung([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSImpOhneZuordnung(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSImpArt(int iModus)
		{
			bool result = this.setVSImpArt(iModus, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSImpMitFil([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSImpMitFil(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSErzeugRech(int iModus)
		{
			// This setter is named setVSErzeugRech, but the getter it pairs with is
			// getVSImpErzeugRech.
			bool result = this.setVSErzeugRech(iModus, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSImpErzeugRechNurBezahlt([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSImpErzeugRechNurBezahlt(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSImpErzeugRechNurLager([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSImpErzeugRechNurLager(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSImpErzeugRechDezentral([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSImpErzeugRechDezentral(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSImpErzeugRechAdrCheck([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSImpErzeugRechAdrCheck(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSImpDruckRech([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSImpDruckRech(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSImpDruckLaufz([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSImpDruckLaufz(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSPlattform(string strPltFrm)
		{
			bool result = this.setVSPlattform(strPltFrm, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSNoImpRet([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSNoImpRet(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSNoDZV([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setVSNoDZV(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setSchuheDE([MarshalAs(UnmanagedType.U1)] bool bWert)
		{
			bool result = this.setSchuheDE(bWert, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setTXImpDVZ(string str)
		{
			bool result = this.setTXImpDVZ(str, true);
			return result;
		}
		
		[return: MarshalAs(UnmanagedType.U1)]
		public bool setVSTypFremdPapiere(TypFremdPapiere fp)
		{
			// Accepts any TypFremdPapiere value, including integers cast to the enum, and forwards
			// it unchanged.
			bool result = this.setVSTypFremdPapiere(fp, true);
			return result;
		}
		
		/// <summary>
		/// Called first in the pointer-taking constructor. It puts the object into its no-record
		/// state before anything else runs.
		/// </summary>
		unsafe protected override void init()
		{
			// Ownership flag defaults to true; only the pointer-taking constructor clears it, and
			// only for a non-null pointer.
			this.m_bPtrToDelete = true;
			// Explicit null, so a wrapper built around a missing record holds no native address.
			this.m_pDrareFen = (CAI_DrareFen*)((void*)0);
		}
		
		protected void checkPtr()
		{
		}
		
		/// <summary>
		/// The attribute opts this method into seeing corrupted-state exceptions, such as access
		/// violations, that native calls can raise.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool b)
		{
			// b is true on an explicit Dispose and false on the finalizer path, following the
			// usual Dispose(bool) pattern.
			if (b)
			{
				try
				{
					// DisposeManaged only calls jyv(), so this branch does the same native-side
					// work as the else branch.
					this.DisposeManaged();
				}
				finally
				{
					// In a finally block, so base.Dispose(true) runs even when jyv() throws
					// through DisposeManaged.
					base.Dispose(true);
				}
			}
			else
			{
				try
				{
					// Called directly instead of through DisposeManaged; the effect is the same
					// jyv() call.
					this.jyv();
				}
				finally
				{
					// Passes false on to the base class so it also follows its finalizer-path
					// rules.
					base.Dispose(false);
				}
			}
		}
		
		/// <summary>
		/// The numeric values are set explicitly, so the order of declaration does not change them.
		/// getObjList() uses sort_nr = 1.
		/// </summary>
		public enum SortModus
		{
			
			sort_anzeige = 2,
			
			sort_nr = 1,
			
			sort_null = 0
		}
		
		/// <summary>
		/// Values are explicit rather than by position: IDStdFTP is declared last, but its value 3
		/// comes from the assignment. NO_FREMD = 0 is the enum's default value, which a new or
		/// zeroed variable of this type holds.
		/// </summary>
		public enum TypFremdPapiere
		{
			
			ZALANDO_CR = 2,
			
			SCHUHE_DE = 1,
			
			NO_FREMD = 0,
			
			IDStdFTP = 3
		}
	}
}
