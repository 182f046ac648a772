/*
 * Two converter parameter values for instrument types: name (0) and image (1).
 */
namespace PTPresentation.Util
{
    public enum InstrumentTypeConverterParam
    { 
        name,
        image 
    }
}
