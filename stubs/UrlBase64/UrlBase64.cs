// Stand-in for the NuGet package UrlBase64 (NeoSmart.Utils.UrlBase64), which is not served here:
// base64url (RFC 4648 section 5) decoding, the one member 015 calls.
using System;

namespace NeoSmart.Utils
{
    public static class UrlBase64
    {
        public static byte[] Decode(string encoded)
        {
            string s = encoded.Replace('-', '+').Replace('_', '/');
            return Convert.FromBase64String(s.PadRight(s.Length + (4 - s.Length % 4) % 4, '='));
        }
    }
}
