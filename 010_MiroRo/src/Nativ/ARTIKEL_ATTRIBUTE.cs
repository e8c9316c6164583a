namespace MiroRo
{
	/// <summary>
	/// The article attributes that name a catalogue (KENNUNG of the attribute table ARTATTRI). Their
	/// numbers appear nowhere in the code (the numbers written out in AI_Artikel and AI_Lieferant,
	/// 1000-2025, are other attributes); until the data shows them they are negative, and the
	/// attribute functions of Module1 refuse a negative number.
	/// </summary>
	public enum ARTIKEL_ATTRIBUTE
	{
		aaAttributNameWG = -1,
		aaAttributNameSaison = -2,
		aaAttributNameMat = -3,
		aaAttributNamePrKl = -4,
		aaAttributNameWeite = -5,
		aaAttributNameZielG = -6,
		aaAttributNameSigPkTxt = -7,
		aaAttributNameSigKonf = -8,
		aaAttributNameSigFrische = -9,
		aaAttributNameSigService = -10
	}
}
