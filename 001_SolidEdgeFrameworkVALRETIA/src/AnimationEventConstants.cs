/*
 * Numeric codes 1 to 4 for before and after frame-update animation events.
 */
namespace SolidEdgeFramework_VALRETIA
{
    public enum AnimationEventConstants
    {
        AfterDragComponentFrameUpdate = 4,
        AfterTimelineFrameUpdate = 2,
        BeforeDragComponentFrameUpdate = 3,
        BeforeTimelineFrameUpdate = 1
    }
}
