/*
 * Contract producing ApiAppDto results for enrollment and ImportAttendence requests, each typed by
 * its own payload.
 */
using EntityModels;

namespace Business.ApplicationService
{
    public interface ICanvasEnrollmentAppLogic
    { 
        ApiAppDto<CanvasEnrollmentCreate> EnrollFactory(CanvasApiDto<CanvasEnrollmentCreate> canvasApiDto);
        ApiAppDto<CanvasApiImportAttendence> ImportAttendenceFactory(CanvasApiDto<CanvasApiImportAttendence> canvasApiDto);
    }
}
