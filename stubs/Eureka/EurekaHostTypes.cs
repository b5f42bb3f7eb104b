// Stand-in for the Eureka host's type library: the interfaces and types that 005's COM
// declarations name and do not declare. They are left empty: a stand-in interface may only
// declare members that its class already declares, and nothing in the project calls them.
namespace Eureka
{
    public interface IEurekaBreakpointsDisp { }
    public interface IEurekaCamOperationDisp { }
    public interface IEurekaCamOperationsDisp { }
    public interface IEurekaCamOperationsLibraryDisp { }
    public interface IEurekaCamProgramDisp { }
    public interface IEurekaCamProgramsDisp { }
    public interface IEurekaCircle3dDisp { }
    public interface IEurekaCollisionsDisp { }
    public interface IEurekaControllerAxesDisp { }
    public interface IEurekaToolbars { }

    public interface Breakpoints { }
    public interface CamOperation { }
    public interface CamOperations { }
    public interface CamOperationsLibrary { }
    public interface CamProgram { }
    public interface CamPrograms { }
    public interface Circle3d { }
    public interface Collisions { }
    public interface ControllerAxes { }
    public interface ControllerAxis { }
    public interface RectangularGrid { }
    public interface ReversePost { }
    public interface Setup { }
    public interface Setups { }
    public interface Shape { }
    public interface Shapes { }
    public interface SimRecorder { }
    public interface Simulation { }
    public interface StatusBar { }
    public interface TextSelection { }
    public interface TextStrings { }
    public interface ToolBar { }
    public interface ToolBars { }
    public interface Tool { }

    public interface EurekaVec3d { }
    public interface Parameter { }
    public interface face { }
}
