/*
 * Two upload modes with implicit values: deep 0, shallow 1.
 */
namespace SolidEdgeFramework_VALRETIA
{
    public enum UploadType
    {
        DeepUploadType,
        ShallowUploadType
    }
}
