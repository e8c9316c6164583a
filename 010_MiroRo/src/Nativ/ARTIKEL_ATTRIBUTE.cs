namespace MiroRo
{
	/// <summary>
	/// The article attributes that name a catalogue (KENNUNG of the attribute table ARTATTRI). The
	/// code writes no number for them; they are numbered 1 to 10 in the order declared here, below
	/// the attribute numbers written out in AI_Artikel, AI_Lieferant and the other catalogues
	/// (1000 to 2025), so the two never meet.
	/// </summary>
	public enum ARTIKEL_ATTRIBUTE
	{
		aaAttributNameWG = 1,
		aaAttributNameSaison = 2,
		aaAttributNameMat = 3,
		aaAttributNamePrKl = 4,
		aaAttributNameWeite = 5,
		aaAttributNameZielG = 6,
		aaAttributNameSigPkTxt = 7,
		aaAttributNameSigKonf = 8,
		aaAttributNameSigFrische = 9,
		aaAttributNameSigService = 10
	}
}
