/// <summary>
/// ServiceProviderEnum provides the types of service providers.
/// </summary>
public enum ServiceProviderEnum
{
    /// <summary>
    /// Explicit numbers tie each value to its stored or configured integer, so reordering them
    /// keeps the mapping.
    /// </summary>
    Rijndael = 0,
    RC2 = 1, 
    DES = 2,
    TripleDES = 3 
}
