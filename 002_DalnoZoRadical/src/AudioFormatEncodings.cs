/*
 * Lists the sample encodings a header tag can name, numbered from zero.
 */
namespace DalnoZo.Radical
{
    public enum AudioFormatEncodings : uint
    {
        PCM,
        VAG,
        PCMB,
        XADP,
        GADP,
        RADP
    }
}
