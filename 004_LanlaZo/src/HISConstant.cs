namespace HISConstant
{
  /// <summary>
  /// General constants. OK is dialog 1 of the text table's program 32, where PPCInvOptionen reads
  /// the same OK and Abbrechen texts (32, 1, 100035/100036).
  /// </summary>
  public enum EnumAllg
  {
    OK = 1
  }

  /// <summary>
  /// The rights a user may hold on a branch; the branch pick list takes READ as its sort column.
  /// </summary>
  public enum EnumRechtFiliale
  {
    READ
  }
}
