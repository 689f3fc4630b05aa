/*
 * Connects one add-on assembly and the host in both directions. Get_event must run first. It
 * stores the Executer in exec, loads the assembly from the Plugins folder under the startup path,
 * creates the exported type named UCCNCplugin, and copies the name, version and author the add-on
 * reports into Plugproperties. The *_event methods then call that instance by reflection, by
 * method name, only while enabled is true, and mostly turn failures into return codes. Init_event
 * hands this object to the add-on, which calls back through the remaining public methods; these
 * forward to exec, exec.mainform or UC100.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using UCCNC;
using System.Drawing;
using System.Windows.Forms;
using Datatypes;

namespace Plugininterface
{
    /// <summary>
    /// One Entry serves one add-on. Plugproperties holds that add-on's type and object, and exec is
    /// the host object that every callback method reaches, so both must be set before anything else
    /// is called.
    /// </summary>
    public class Entry
    {
        /// <summary>
        /// EditorBrowsable Never hides the member from code completion in other projects but leaves
        /// it public and callable. exec stays null until Get_event assigns it, so any forwarding
        /// method called earlier throws a NullReferenceException.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public Executer exec;
        /// <summary>
        /// Created together with the Entry and filled in place by Get_event. Every *_event method
        /// takes plugintype and plugininstance from it, so those methods depend on a successful
        /// Get_event.
        /// </summary>
        public Pluginproperties Plugproperties=new Pluginproperties();
        /// <summary>
        /// Checked by every *_event method except Get_event before reflecting into the add-on. When
        /// it is false, the int-returning methods give -2, Informplugin_event gives null and the
        /// void ones do nothing. The callback methods further down never read it.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool enabled=true;
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool callstartup = true;
        public Entry()
        {
        }
        /// <summary>
        /// Builds the size from the AS3 object's screensizeX and screensizeY; for example, 1024 and
        /// 768 give Size(1024, 768). Needs exec and its mainform set.
        /// </summary>
        public Size Getformsize()
        {
        	return new Size(exec.mainform.AS3.screensizeX,exec.mainform.AS3.screensizeY);
        }
        /// <summary>
        /// The main form comes back typed as a plain Form, so callers see only Form members unless
        /// they cast.
        /// </summary>
        public Form Getmainform()
        {
        	return exec.mainform;
        }
        /// <summary>
        /// Loads the file named by pluginfilename from the Plugins subfolder of the application
        /// startup path and looks through its exported types for one whose simple name is
        /// UCCNCplugin. Returns true only when such a type was found and its Getproperties_event
        /// call and the copying after it succeeded. Any exception from loading, creating or
        /// invoking gives false, possibly after Plugproperties was already partly filled. exec is
        /// stored before anything can fail, so it is set even when the result is false.
        /// </summary>
        public bool Get_event(String pluginfilename,Executer exec)
        {
        	bool found=false;
        	this.exec=exec;
        	// A fresh, empty object handed to the add-on's Getproperties_event; afterwards only
        	// the object the add-on returns is read.
        	Pluginproperties properties=new Pluginproperties();
        	System.Reflection.Assembly asm=null;
        	try
        	{
        		// A missing or unreadable file, or one that is not a loadable assembly, throws
        		// here, and the method returns false through the catch.
        		asm = System.Reflection.Assembly.LoadFile(System.Windows.Forms.Application.StartupPath+"/Plugins/"+pluginfilename);
	        	// GetExportedTypes lists only publicly visible types, so a non-public class with
	        	// the expected name is never found.
	        	System.Type[] types=asm.GetExportedTypes();
	        	foreach (Type type in types)
	        	{
	        		// The name is compared without its namespace. The loop does not stop at the
	        		// first match, so if several exported types share this simple name, the last
	        		// one overwrites plugintype and plugininstance.
	        		if(type.Name == "UCCNCplugin")
	        		{
	        			Plugproperties.plugintype=type;
	        			// Activator.CreateInstance needs a public parameterless constructor.
	        			// Without one it throws, and Get_event returns false with plugintype
	        			// already assigned.
	        			Plugproperties.plugininstance= Activator.CreateInstance(type);
	        			found=true;
	        			// The add-on gets an empty Pluginproperties and must return a
	        			// Pluginproperties. If it returns another type, properties becomes null, the
	        			// next line throws, and the method returns false even though found was already
	        			// set.
	        			var result=Plugproperties.plugintype.InvokeMember("Getproperties_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{properties});
	        			properties=result as Pluginproperties;
	        			// Only name, version and author are copied over; pluginfilename on
	        			// Plugproperties keeps whatever value it had.
	        			Plugproperties.pluginname=properties.pluginname;
	        			Plugproperties.pluginversion=properties.pluginversion;
	        			Plugproperties.author=properties.author;
	        		}
	        	}
	        	// When no type matches, the loop simply ends and false is returned without any
	        	// exception.
	        	return(found);
        	}
        	catch(Exception)
        	{
				return(false);
        	}
        }
        /// <summary>
        /// Passes this Entry to the add-on, which gives it the callback methods below. Unlike the
        /// other notifications, there is no try/catch here. An exception from the add-on, or a null
        /// plugintype after a Get_event that found nothing, reaches the caller.
        /// </summary>
        public void Init_event()
        {
        	if(enabled)Plugproperties.plugintype.InvokeMember("Init_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{this});
        }
		/// <summary>
		/// Exceptions from the add-on are swallowed, and the method returns nothing, so the caller
		/// cannot tell whether startup ran.
		/// </summary>
		public void Startup_event()
        {
        	if(enabled)
        	{
			try
			{
				Plugproperties.plugintype.InvokeMember("Startup_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{});
			}catch{}
        	}
        }
        /// <summary>
        /// Uses the return codes shared by the int-returning notifications: 0 when the add-on
        /// method ran, -1 when InvokeMember threw, and -2 when enabled is false. InvokeMember
        /// throws for a missing method, for an argument list that does not fit, or for an exception
        /// inside the add-on, which reflection wraps in a TargetInvocationException.
        /// </summary>
        public int Showup_event()
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Showup_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			else return(-2);
        }
        /// <summary>
        /// Same codes as Showup_event; when disabled, control falls through to the final return of
        /// -2 instead of taking an else branch.
        /// </summary>
        public int Shutdown_event()
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Shutdown_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			return(-2);
        }
        /// <summary>
        /// A second try surrounds the usual pattern, and its catch also returns -2. The inner catch
        /// already turns add-on failures into -1, so that is what a failing loop call reports.
        /// </summary>
        public int Loop_event()
        {
        	try
        	{
	        	if(enabled)
				{
					try
					{
						Plugproperties.plugintype.InvokeMember("Loop_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{});
						return(0);
					}
					catch
					{
						return(-1);
					}
				}
				return(-2);
			}
			catch{return(-2);}
        }
        /// <summary>
        /// Follows the 0, -1, -2 convention; the add-on method takes no arguments here.
        /// </summary>
        public int Configure_event()
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Configure_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			else return(-2);
        }
        /// <summary>
        /// The arguments are boxed into the object array in the order the add-on's method must
        /// declare them. A different count or incompatible types make InvokeMember throw, which
        /// gives -1.
        /// </summary>
        public int Buttonpress_event(int buttonnumber,bool onscreen)
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Buttonpress_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{buttonnumber,onscreen});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			else return(-2);
        }
        /// <summary>
        /// The string array is wrapped as the single element of the argument array, so the add-on
        /// receives it as one parameter. Being void, this method stays silent both when disabled
        /// and when the call fails.
        /// </summary>
        public void Macroerrormessage_event(String[] messagelines)
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Macroerrormessage_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{messagelines});
				}
				catch
				{
				}
			}
        }
        /// <summary>
        /// X, Y and Istopview are passed in that order; the result follows the same three codes.
        /// </summary>
        public int Toolpathclick_event(double X,double Y,bool Istopview)
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Toolpathclick_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{X,Y,Istopview});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			else return(-2);
        }
        /// <summary>
        /// labelnumber comes first and Ismainscreen second; 0, -1 or -2 as usual.
        /// </summary>
        public int Textfieldclick_event(int labelnumber,bool Ismainscreen)
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Textfieldclick_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{labelnumber,Ismainscreen});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			else return(-2);
        }
        /// <summary>
        /// Adds the typed text as a third argument after labelnumber and Ismainscreen.
        /// </summary>
        public int Textfieldtexttyped_event(int labelnumber,bool Ismainscreen,String text)
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Textfieldtexttyped_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{labelnumber,Ismainscreen,text});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			else return(-2);
        }
        /// <summary>
        /// Cyclethreadstart_event and Cyclethreadfinish_event are separate reflective calls, so
        /// each reports its own 0, -1 or -2.
        /// </summary>
        public int Cyclethreadstart_event()
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Cyclethreadstart_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			else return(-2);
        }
        public int Cyclethreadfinish_event()
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Cyclethreadfinish_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			else return(-2);
        }
        /// <summary>
        /// Not a notification to this add-on. It passes Pluginfilename and Message to
        /// exec.Informplugin and returns whatever that gives, so an add-on can reach another add-on
        /// through the host.
        /// </summary>
        public object Informplugin(String Pluginfilename,object Message)
        {
        	return(exec.Informplugin(Pluginfilename,Message));
        }
        /// <summary>
        /// Returns the add-on's own return value. Null comes back when disabled, when the call
        /// throws, or when the add-on itself returned null, and the caller cannot tell these cases
        /// apart.
        /// </summary>
        public object Informplugin_event(object Message)
        {
        	if(enabled)
			{
				try
				{
					return(Plugproperties.plugintype.InvokeMember("Informplugin_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{Message}));
				}
				catch
				{
					return(null);
				}
			}
			else return (null);
        }
         /// <summary>
         /// Hands Message to exec.Informplugins; no result comes back to the calling add-on.
         /// </summary>
         public void Informplugins(object Message)
        {
        	exec.Informplugins(Message);
        }
        /// <summary>
        /// Any failure inside this add-on is dropped here, so nothing propagates back to the code
        /// that delivered the message.
        /// </summary>
        public void Informplugins_event(object Message)
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Informplugins_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{Message});
				}
				catch{}
			}
        }
        /// <summary>
        /// Void notifications like this one and the two after it give no result; a disabled add-on
        /// and a throwing add-on both end silently.
        /// </summary>
        public void Fixturechanged_event(int Fixturenumber)
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Fixturechanged_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{Fixturenumber});
				}
				catch{}
			}
        }
        public void Resetchanged_event(bool Newresetstate)
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Resetchanged_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{Newresetstate});
				}
				catch{}
			}
        }
        public void Stoppressed_event()
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Stoppressed_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{});
				}
				catch{}
			}
        }
        /// <summary>
        /// From here down, the methods are calls an add-on makes into the host. None of them checks
        /// enabled, and each needs exec set by Get_event.
        /// </summary>
        public bool IsMoving()
        {
            return(exec.IsMoving());
        }
        /// <summary>
        /// The machine-position getters for X through C forward one to one to exec. The Get?pos and
        /// Get?scale groups below follow the same pattern with their own exec methods.
        /// </summary>
        public double GetXmachpos()
        {
            return(exec.GetXmachpos());
        }
        public double GetYmachpos()
        {
            return(exec.GetYmachpos());
        }
        public double GetZmachpos()
        {
            return(exec.GetZmachpos());
        }
        public double GetAmachpos()
        {
            return(exec.GetAmachpos());
        }
        public double GetBmachpos()
        {
            return(exec.GetBmachpos());
        }
        public double GetCmachpos()
        {
            return(exec.GetCmachpos());
        }
        public double GetXpos()
        {
            return(exec.GetXpos());
        }
        public double GetYpos()
        {
            return(exec.GetYpos());
        }
        public double GetZpos()
        {
            return(exec.GetZpos());
        }
        public double GetApos()
        {
            return(exec.GetApos());
        }
        public double GetBpos()
        {
            return(exec.GetBpos());
        }
        public double GetCpos()
        {
            return(exec.GetCpos());
        }
        public double GetXscale()
        {
            return(exec.GetXscale());
        }
        public double GetYscale()
        {
            return(exec.GetYscale());
        }
        public double GetZscale()
        {
            return(exec.GetZscale());
        }
        public double GetAscale()
        {
            return(exec.GetAscale());
        }
        public double GetBscale()
        {
            return(exec.GetBscale());
        }
        public double GetCscale()
        {
            return(exec.GetCscale());
        }
        /// <summary>
        /// StopWithDeccel and Stop reach two different exec methods; this wrapper adds no logic to
        /// either.
        /// </summary>
        public void StopWithDeccel()
        {
        	exec.StopWithDeccel();
        }
        public void Stop()
        {
        	exec.Stop();
        }
        /// <summary>
        /// The delay is handled entirely by exec.Wait; no check on milliseconds is made here.
        /// </summary>
        public void Wait(int milliseconds)
        {
            exec.Wait(milliseconds);
        }
        /// <summary>
        /// Port and pin numbers go to exec unchanged. IsValidPortPin near the end can check a pair
        /// beforehand.
        /// </summary>
        public void Setoutpin(int portnumber, int pinnumber)
        {
        	exec.Setoutpin(portnumber,pinnumber);
        }
        public void Clroutpin(int portnumber, int pinnumber)
        {
        	exec.Clroutpin(portnumber,pinnumber);
        }
        /// <summary>
        /// Sends the code straight to the main form's SendMDI with false as its second argument.
        /// Codelist and Codesync instead go through exec's Callfromplugin methods.
        /// </summary>
        public void Code(string code)
        {
        	exec.mainform.SendMDI(code,false); 
        }
        public void Codelist(List<String> listofcodes)
        {
        	exec.CodelistCallfromplugin(listofcodes);
        }
        public void Codesync(String code)
        {
        	exec.CodesyncCallfromplugin(code);
        }
        public void Callbutton(int buttonnumber)
        {
        	exec.Callbutton(buttonnumber);
        }
        /// <summary>
        /// section, key and defaultvalue go to exec unchanged, and Writekey below stores through
        /// the same exec object.
        /// </summary>
        public string Readkey(string section,string key,string defaultvalue)
        {
            return(exec.Readkey(section,key,defaultvalue));
        }
        public void Writekey(string section,string key,string value)
        {
            exec.Writekey(section,key,value);
        }
        /// <summary>
        /// isAS3 picks the target: true goes to exec.mainform.AS3, false to exec.mainform.AS3jog.
        /// The field, list, combobox, control and layer methods that follow all use this same
        /// switch and pass their other arguments unchanged.
        /// </summary>
        public string Getfield(bool isAS3,int fieldnumber)
        {
        	if(isAS3)
            {
                return(exec.mainform.AS3.Getfield(fieldnumber));
            }
            else
            {
                return(exec.mainform.AS3jog.Getfield(fieldnumber));
            }
        }
        public void Setfield(bool isAS3,double val,int fieldnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Setfield(val,fieldnumber);
            }
            else
            {
                exec.mainform.AS3jog.Setfield(val,fieldnumber);
            }
        }
        public void Setfieldtext(bool isAS3,String val,int fieldnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Setfieldtext(val,fieldnumber);
            }
            else
            {
                exec.mainform.AS3jog.Setfieldtext(val,fieldnumber);
            }
        }
        public void ChangeaxisDROvalue(int axisnumber,string val)
        {
        	exec.ChangeaxisDROvalue(axisnumber,val);
        }
        public void Validatefield(bool isAS3,int fieldnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Validatefield(fieldnumber);
            }
            else
            {
                exec.mainform.AS3jog.Validatefield(fieldnumber);
            }
        }
        /// <summary>
        /// Calls both AS3 and AS3jog in turn, unlike the isAS3 methods that touch only one of them.
        /// </summary>
        public void Focusoutoffield()
        {
        	exec.mainform.AS3.Focusoutoffield();
        	exec.mainform.AS3jog.Focusoutoffield();
        }
        /// <summary>
        /// GetLED and SetLED go through exec, while Getbutton and Getbuttonstate below read the AS3
        /// object directly.
        /// </summary>
        public bool GetLED(int LEDnumber)
        {
            return(exec.GetLED(LEDnumber));
        }
        public void SetLED(bool state,int LEDnumber)
        {
        	exec.SetLED(state,LEDnumber);
        }
        /// <summary>
        /// Reads only from AS3; these two button queries offer no isAS3 choice.
        /// </summary>
        public bool Getbutton(int buttonumber)
        {
        	return(exec.mainform.AS3.Getbutton(buttonumber));
        }
        public bool Getbuttonstate(int buttonumber)
        {
        	return(exec.mainform.AS3.Getbuttonstate(buttonumber));
        }
        public void Addlist(bool isAS3,string labelfont,string textalign,int fontsize,int fontcolor,int posX,int posY,int Width, int Height, int labelnumber,int layernumber)
	    {
            if(isAS3)
            {
                exec.mainform.AS3.Addlist(labelfont,textalign,fontsize,fontcolor,posX,posY,Width,Height,labelnumber,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addlist(labelfont,textalign,fontsize,fontcolor,posX,posY,Width,Height,labelnumber,layernumber);
            }
	    }
        /// <summary>
        /// Returns the list object from whichever target isAS3 selects.
        /// </summary>
        public List<String> Getlist(bool isAS3,int labelnumber)
        {
            if(isAS3)
            {
                return(exec.mainform.AS3.Getlist(labelnumber));
            }
            else
            {
                return(exec.mainform.AS3jog.Getlist(labelnumber));
            }
        }
         public List<String> GetMDIhistory(bool isAS3)
        {
            if(isAS3)
            {
                return(exec.mainform.AS3.GetMDIhistory());
            }
            else
            {
                return(exec.mainform.AS3jog.GetMDIhistory());
            }
        }
         public void ClearMDIhistory(bool isAS3)
        {
            if(isAS3)
            {
                exec.mainform.AS3.ClearMDIhistory();
            }
            else
            {
                exec.mainform.AS3jog.ClearMDIhistory();
            }
        }
          public void Additemtolist(bool isAS3,String val,int labelnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Additemtolist(val,labelnumber);
            }
            else
            {
                exec.mainform.AS3jog.Additemtolist(val,labelnumber);
            }
        }
          public void Additemtolistbeginning(bool isAS3,String val,int labelnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Additemtolistbeginning(val,labelnumber);
            }
            else
            {
                exec.mainform.AS3jog.Additemtolistbeginning(val,labelnumber);
            }
        }
        public void Addcomboboxitem(bool isAS3,String val,int labelnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Addcomboboxitem(val,labelnumber);
            }
            else
            {
                exec.mainform.AS3jog.Addcomboboxitem(val,labelnumber);
            }
        }
        public void Clearcomboboxitems(bool isAS3,int labelnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Clearcomboboxitems(labelnumber);
            }
            else
            {
                exec.mainform.AS3jog.Clearcomboboxitems(labelnumber);
            }
        }
        public void Validatenewcomboboxitems(bool isAS3,int labelnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Validatenewcomboboxitems(labelnumber);
            }
            else
            {
                exec.mainform.AS3jog.Validatenewcomboboxitems(labelnumber);
            }
        }
        public void Clearlist(bool isAS3,int labelnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Clearlist(labelnumber);
            }
            else
            {
                exec.mainform.AS3jog.Clearlist(labelnumber);
            }
        }
        public int Getselectedindexinlist(bool isAS3,int labelnumber)
        {
        	if(isAS3)
            {
                return(exec.mainform.AS3.Getselectedindexinlist(labelnumber));
            }
            else
            {
                return(exec.mainform.AS3jog.Getselectedindexinlist(labelnumber));
            }
        }
        /// <summary>
        /// Returns whatever int the selected object's Setselectedindexinlist gives.
        /// </summary>
        public int Setselectedindexinlist(bool isAS3,int labelnumber,int index)
        {
        	if(isAS3)
            {
                return(exec.mainform.AS3.Setselectedindexinlist(labelnumber,index));
            }
            else
            {
                return(exec.mainform.AS3jog.Setselectedindexinlist(labelnumber,index));
            }
        }
        public void Addbutton(bool isAS3,double x,double y,double w,double h,bool toggletype,bool blinktype,int picturenumber,int buttonnumber,int layernumber)
        {
            if(isAS3)
            {
                exec.mainform.AS3.Addbutton(x,y,w,h,toggletype,blinktype,picturenumber,buttonnumber,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addbutton(x,y,w,h,toggletype,blinktype,picturenumber,buttonnumber,layernumber);
            }
        }
        public void Addcolorpick(bool isAS3,double x,double y,double w,double h,int LEDnumber,int layernumber)
        {
            if(isAS3)
            {
                exec.mainform.AS3.Addcolorpick(x,y,w,h,LEDnumber,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addcolorpick(x,y,w,h,LEDnumber,layernumber);
            }
        }
        public void Setcolorpickercolor(bool isAS3,int theColor,int IDnumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.Setcolorpickercolor(theColor,IDnumber);
            }
            else
            {
                exec.mainform.AS3jog.Setcolorpickercolor(theColor,IDnumber);
            }
        }
        public int Getcolorpickercolor(bool isAS3,int labelnumber)
        {
            if(isAS3)
            {
                return(exec.mainform.AS3.Getcolorpickercolor(labelnumber));
            }
            else
            {
                return(exec.mainform.AS3jog.Getcolorpickercolor(labelnumber));
            }
        }
        public void Addled(bool isAS3,double x,double y,double w,double h,bool blinktype,int picturenumber,int LEDnumber,int layernumber)
        {
            if(isAS3)
            {
                exec.mainform.AS3.Addled(x,y,w,h,blinktype,picturenumber,LEDnumber,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addled(x,y,w,h,blinktype,picturenumber,LEDnumber,layernumber);
            }
        }
        /// <summary>
        /// Overload without blinktype; it forwards to the full Addled with blinktype set to false.
        /// </summary>
        public void Addled(bool isAS3,double x,double y,double w,double h,int picturenumber,int LEDnumber,int layernumber)
        {
            Addled(isAS3,x,y,w,h,false,picturenumber,LEDnumber,layernumber);
        }
        public void Addbackground(bool isAS3,double x,double y,double w,double h,int picturenumber,int backgroundnumber,int layernumber)
        {
            if(isAS3)
            {
                exec.mainform.AS3.Addbackground(x,y,w,h,picturenumber,backgroundnumber,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addbackground(x,y,w,h,picturenumber,backgroundnumber,layernumber);
            }
        }
        public void Switchbutton(bool isAS3, bool Ison,int Buttonnumber)
        {
            if(isAS3)
            {
                exec.mainform.AS3.Switchbutton(Ison,Buttonnumber);
            }
            else
            {
                exec.mainform.AS3jog.Switchbutton(Ison,Buttonnumber);
            }
        }
        public void Sendallbuttonsup(bool isAS3)
        {
            if(isAS3)
            {
                exec.mainform.AS3.Sendallbuttonsup();
            }
            else
            {
                exec.mainform.AS3jog.Sendallbuttonsup();
            }
        }
        public void Addfill(bool isAS3,int fillcolor,int posX,int posY,int sizeX, int sizeY, double transparency, int labelnumber,int layernumber)
        {
            if(isAS3)
            {
                exec.mainform.AS3.Addfill(fillcolor,posX,posY,sizeX,sizeY,transparency,labelnumber,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addfill(fillcolor,posX,posY,sizeX,sizeY,transparency,labelnumber,layernumber);
            }
        }
        public void AddUCCAM(bool isAS3, int fillcolor, int posX, int posY, int sizeX, int sizeY, int labelnumber, int layernumber)
        {
            if (isAS3)
            {
                exec.mainform.AS3.AddUCCAM(fillcolor, posX, posY, sizeX, sizeY, labelnumber, layernumber);
            }
            else
            {
                exec.mainform.AS3jog.AddUCCAM(fillcolor, posX, posY, sizeX, sizeY, labelnumber, layernumber);
            }
        }
        public void Addcombobox(bool isAS3,int posX,int posY,int Width,int fontsize, int fontcolor,int Numberofaxis,int labelnumber,int layernumber)
        {
            if(isAS3)
            {
                exec.mainform.AS3.Addcombobox(posX,posY,Width,fontsize,fontcolor,Numberofaxis,labelnumber,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addcombobox(posX,posY,Width,fontsize,fontcolor,Numberofaxis,labelnumber,layernumber);
            }
        }
        public void Addlabel(bool isAS3,string labeltext,string labelfont,string textalign,int fontsize,int fontcolor,int posX,int posY,int layernumber)
	    {
            if(isAS3)
            {
                exec.mainform.AS3.Addlabel(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addlabel(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,layernumber);
            }
	    }
        public void Addcodeview(bool isAS3,string labeltext,string labelfont,string textalign,int fontsize,int fontcolor,int posX,int posY,int Width,int Height,int layernumber)
	    {
            if(isAS3)
            {
                exec.mainform.AS3.Addcodeview(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,Width,Height,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addcodeview(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,Width,Height,layernumber);
            }
	    }
        public void Addcheckbox(bool isAS3,string labeltext,string labelfont,int fontsize,int fontcolor,int posX,int posY,int boxnumber,int layernumber)
	    {
            if(isAS3)
            {
                exec.mainform.AS3.Addcheckbox(labeltext,labelfont,fontsize,fontcolor,posX,posY,boxnumber,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addcheckbox(labeltext,labelfont,fontsize,fontcolor,posX,posY,boxnumber,layernumber);
            }
	    }
        public string Getcomboboxselection(bool isAS3,int labelnumber)
        {
            if(isAS3)
            {
                return(exec.mainform.AS3.Getcomboboxselection(labelnumber));
            }
            else
            {
                return(exec.mainform.AS3jog.Getcomboboxselection(labelnumber));
            }
        }
        public void Updatecomboboxselection(bool isAS3,int selectedindex,int labelnumber)
        {
            if(isAS3)
            {
                 exec.mainform.AS3.Updatecomboboxselection(selectedindex,labelnumber);
            }
            else
            {
                 exec.mainform.AS3jog.Updatecomboboxselection(selectedindex,labelnumber);
            }
        }
        public bool Getcheckboxstate(bool isAS3,int checkboxnumber)
        {
            if(isAS3)
            {
                return(exec.mainform.AS3.Getcheckboxstate(checkboxnumber));
            }
            else
            {
                return(exec.mainform.AS3jog.Getcheckboxstate(checkboxnumber));
            }
        }
        public void Setcheckboxstate(bool isAS3,bool Ison,int Boxnumber)
        {
            if(isAS3)
            {
                exec.mainform.AS3.Setcheckboxstate(Ison,Boxnumber);
            }
            else
            {
                exec.mainform.AS3jog.Setcheckboxstate(Ison,Boxnumber);
            }
        }
        public int Getfieldint(bool isAS3,int labelnumber)
        {
        	if(isAS3)
            {
                return(exec.mainform.AS3.Getfieldint(labelnumber));
            }
            else
            {
                return(exec.mainform.AS3jog.Getfieldint(labelnumber));
            }
        }
        public double Getfielddouble(bool isAS3,int labelnumber)
        {
        	if(isAS3)
            {
                return(exec.mainform.AS3.Getfielddouble(labelnumber));
            }
            else
            {
                return(exec.mainform.AS3jog.Getfielddouble(labelnumber));
            }
        }
        public void Addtab(bool isAS3,String labeltext,string labelfont,string textalign,int fontsize,int fontcolor,int posX,int posY,int labelwidth,int labelheight,int picturenumber,int labelnumber,int parentnumber)
	    {
            if(isAS3)
            {
                exec.mainform.AS3.Addtab(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,labelwidth,labelheight,picturenumber,labelnumber,parentnumber);
            }
            else
            {
                exec.mainform.AS3jog.Addtab(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,labelwidth,labelheight,picturenumber,labelnumber,parentnumber);
            }
	    }
        /// <summary>
        /// Passes layernumber to the selected object's selectlayer; the Add methods take their own
        /// layer or parent numbers separately.
        /// </summary>
        public void selectlayer(bool isAS3,int layernumber)
        {
        	if(isAS3)
            {
                exec.mainform.AS3.selectlayer(layernumber);
            }
            else
            {
                exec.mainform.AS3jog.selectlayer(layernumber);
            }
        }
        public void Addfield(bool isAS3,String labeltext,string labelfont,string textalign,int fontsize,int fontcolor,double posX,double posY,int intextboxwidth,string type,double min,double max,int labelnumber,int parentnumber)
	    {
            if(isAS3)
            {
                exec.mainform.AS3.Addfield(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,intextboxwidth,type,min,max,labelnumber,parentnumber);
            }
            else
            {
                exec.mainform.AS3jog.Addfield(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,intextboxwidth,type,min,max,labelnumber,parentnumber);
            }
	    }
        public void Addimageview(bool isAS3,double x,double y,double w,double h,int labelnumber,int layernumber)
		{
			if(isAS3)
            {
                exec.mainform.AS3.Addimageview(x,y,w,h,labelnumber,layernumber);
            }
            else
            {
                exec.mainform.AS3jog.Addimageview(x,y,w,h,labelnumber,layernumber);
            }
		}
		public void Sendimageview(bool isAS3,Image img, int ID)
		{
			if(isAS3)
            {
                exec.mainform.AS3.Sendimageview(img,ID);
            }
            else
            {
                exec.mainform.AS3jog.Sendimageview(img,ID);
            }
		}
		public void Filterfieldtext(bool isAS3,string val, int labelnumber)
		{
			if(isAS3)
            {
                exec.mainform.AS3.Filterfieldtext(val,labelnumber);
            }
            else
            {
                exec.mainform.AS3jog.Filterfieldtext(val,labelnumber);
            }
		}
		public void Addmdi(bool isAS3,String labeltext,string labelfont,string textalign,int fontsize,int fontcolor,int posX,int posY,int intextboxwidth,int labelnumber,int parentnumber)
	    {
            if(isAS3)
            {
                exec.mainform.AS3.Addmdi(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,intextboxwidth,labelnumber,parentnumber);
            }
            else
            {
                exec.mainform.AS3jog.Addmdi(labeltext,labelfont,textalign,fontsize,fontcolor,posX,posY,intextboxwidth,labelnumber,parentnumber);
            }
	    }
		public void Addtoolpath(bool isAS3,int x,int y,int width,int height,int layer)
	    {
            if(isAS3)
            {
               exec.mainform.AS3.Addtoolpath(x,y,width,height,layer);
            }
            else
            {
                exec.mainform.AS3jog.Addtoolpath(x,y,width,height,layer);
            }
	    }
		public void Addslider(bool isAS3,int x,int y,int length,int colorcode1,int colorcode2,int minvalue,int maxvalue,bool isvertical,int fieldnumber,int layernumber)
		{
			if(isAS3)
			{
				exec.mainform.AS3.Addslider(x,y,length,colorcode1,colorcode2,minvalue,maxvalue,isvertical,fieldnumber,layernumber);
			}
			else
			{
				exec.mainform.AS3jog.Addslider(x,y,length,colorcode1,colorcode2,minvalue,maxvalue,isvertical,fieldnumber,layernumber);
			}
		}
		/// <summary>
		/// Sets the same value and fieldnumber on both AS3 and AS3jog, with no isAS3 parameter.
		/// </summary>
		public void Setslider(int value,int fieldnumber)
		{
			exec.mainform.AS3.Setslider(value,fieldnumber);
			exec.mainform.AS3jog.Setslider(value,fieldnumber);
		}
		/// <summary>
		/// Passes filename to exec.Loadfile; IsLoading below reports exec's loading state.
		/// </summary>
		public void Loadfile(String filename)
		{
			exec.Loadfile(filename);
		}
        public bool IsLoading()
        {
            return(exec.IsLoading());
        }
		/// <summary>
		/// The public name Disablejog maps to exec.Jogdisable, and Disablerapidjog maps to
		/// exec.Jograpiddisable.
		/// </summary>
		public void Disablejog(bool disable)
		{
			exec.Jogdisable(disable);
		}
        public void Disablerapidjog(bool disable)
		{
			exec.Jograpiddisable(disable);
		}
		public double Getvar(int varnum)
		{
			return(exec.Getvar(varnum));
		}
		/// <summary>
		/// MethodImplOptions.NoOptimization tells the JIT not to optimize this method; the body is
		/// a single forward to exec.Setvar.
		/// </summary>
		[MethodImplAttribute(MethodImplOptions.NoOptimization)]
		public void Setvar(double value, int varnum)
		{
			exec.Setvar(value, varnum);
		}
		public int Getanaloginput(int channel)
		{
			return(exec.Getanaloginput(channel));
		}
		public int Getanalogoutput(int channel)
		{
			return(exec.Getanalogoutput(channel));
		}
        public void Setaxishomestate(int axis, bool Ishomed)
        {
			exec.Setaxishomestate(axis, Ishomed);
		}
        /// <summary>
        /// The laser picture fields as add-on code sees them. BrightnessData is a raw byte pointer,
        /// so the struct needs unsafe code enabled to compile.
        /// </summary>
        public struct LaserPictureData
        {
        	public int LaserMode;
            public double StartPosX;
            public double StartPosY;
            public double Feed;
			public double PointXsize;
			public double PointYsize;
			public unsafe byte* BrightnessData;
 			public int ArrayXsize;
			public int ArrayYsize;
        }
        /// <summary>
        /// Copies the eight scalar fields one by one into UC100's own LaserPictureData. The
        /// brightness rows travel as the jagged array argument, and the pointer field is not
        /// copied. The int result comes from UC100.SetPictureData unchanged.
        /// </summary>
        public int SetPictureData(LaserPictureData _LaserPictureData, byte[][] BrightnessDataInput)
        {
            UC100.LaserPictureData _LaserPictureData2 = new UC100.LaserPictureData();
            _LaserPictureData2.LaserMode = _LaserPictureData.LaserMode;
            _LaserPictureData2.StartPosX = _LaserPictureData.StartPosX;
            _LaserPictureData2.StartPosY = _LaserPictureData.StartPosY;
            _LaserPictureData2.Feed = _LaserPictureData.Feed;
            _LaserPictureData2.PointXsize = _LaserPictureData.PointXsize;
            _LaserPictureData2.PointYsize = _LaserPictureData.PointYsize;
            _LaserPictureData2.ArrayXsize = _LaserPictureData.ArrayXsize;
            _LaserPictureData2.ArrayYsize = _LaserPictureData.ArrayYsize;
            return UC100.SetPictureData(_LaserPictureData2, BrightnessDataInput);
        }
		public void Setlaserimage(Image img, double StartX, double StartY, double Width, double Height, double Overrundistance)
		{
			exec.Setlaserimage(img, StartX, StartY, Width, Height, Overrundistance);
		}
		public long Getcodetotalruntimemsec()
		{
			return(exec.Getcodetotalruntimemsec());
		}
		/// <summary>
		/// Goes straight to UC100 rather than exec. The ten values are passed by ref, so the callee
		/// can both read and overwrite the caller's variables.
		/// </summary>
		public void GetDebugData(ref double D1, ref double D2, ref double D3, ref double D4, ref double D5, ref double D6, ref double D7, ref double D8, ref double D9, ref double D10)
		{
            UC100.GetDebugData(ref D1, ref D2, ref D3, ref D4, ref D5, ref D6, ref D7, ref D8, ref D9, ref D10);
		}
        public void Swapaxis(int axis1, int axis2)
		{
			exec.Swapaxis(axis1, axis2); 		
		}
		
		public void Slaveaxis(int masteraxis, int slaveaxis)
		{
			exec.Slaveaxis(masteraxis, slaveaxis);
		}
		
		public void Resetswapaxis()
		{
			exec.Resetswapaxis();
		}
		public void Pluginshowup(string Pluginfilename)
		{
            exec.Pluginshowup(Pluginfilename);
		}
        /// <summary>
        /// Returns the highest valid LED index, not the count. With 100 entries in exec.LEDstates
        /// this gives 99, and an empty array gives -1.
        /// </summary>
        public int GetMaxLED()
        {
            return exec.LEDstates.Length-1;
        }
        /// <summary>
        /// Same rule for exec.ivars: with 50 variables the result is 49.
        /// </summary>
        public int GetMaxVar()
        {
            return exec.ivars.Length-1;
        }
		/// <summary>
		/// Entry's own copy of the host's function description shape, so add-on code works with
		/// Entry.Functionproperties values.
		/// </summary>
		public struct Functionproperties
		{
			public int functioncode;
			public string functionname;
			public string functiondescription;
		}
		/// <summary>
		/// Builds a new list on each call by copying the code, description and name of every host
		/// item in order. An empty host list gives an empty list, and editing the returned structs
		/// does not change the host's items.
		/// </summary>
		public List<Functionproperties> Getbuttonsdescriptions()
		{
			List<UCCNC.Functionproperties> hostlist=exec.Getbuttonsdescriptions();
			List<Functionproperties> list=new List<Functionproperties>();
			for(int i=0;i<hostlist.Count;i++)
			{
				Functionproperties item=new Functionproperties();
				item.functioncode=hostlist[i].functioncode;
				item.functiondescription=hostlist[i].functiondescription;
				item.functionname=hostlist[i].functionname;
				list.Add(item);
			}
			return(list);
		}
		/// <summary>
		/// Same field-by-field copy as Getbuttonsdescriptions, taken from exec.GetLEDsdescriptions.
		/// </summary>
		public List<Functionproperties> GetLEDsdescriptions()
		{
			List<UCCNC.Functionproperties> hostlist=exec.GetLEDsdescriptions();
			List<Functionproperties> list=new List<Functionproperties>();
			for(int i=0;i<hostlist.Count;i++)
			{
				Functionproperties item=new Functionproperties();
				item.functioncode=hostlist[i].functioncode;
				item.functiondescription=hostlist[i].functiondescription;
				item.functionname=hostlist[i].functionname;
				list.Add(item);
			}
			return(list);
		} 
		/// <summary>
		/// Hidden from code completion like the next two members. Axis, Dir and Speed go unchanged
		/// to exec, and its int result is returned.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public int JogOnSpeed(int Axis, bool Dir, double Speed)
		{
			
			return(exec.JogOnSpeed(Axis, Dir, Speed));
		}
		[EditorBrowsable(EditorBrowsableState.Never)]
		public int AddLinearMoveRel(int Axis, double Step, int StepCount ,double Speed, bool Dir)
		{
			return(exec.AddLinearMoveRel(Axis,Step,StepCount, Speed, Dir));
		}
		/// <summary>
		/// Calls UC100 directly instead of going through exec.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public int MPGJogOff(int MPG)
		{
			
			return(UC100.MPGJogOff(MPG));
		}
		public string Getgcodefilename()
		{
			return(exec.Getgcodefilename());
		}
		
		public int Showplugin(string pluginfilename)
		{
			return(exec.Showplugin(pluginfilename));
		}
		public int Configplugin(string pluginfilename)
		{
			return(exec.Configplugin(pluginfilename));
		}
		/// <summary>
		/// The Modbus methods forward to exec. The set methods report success as a bool, and the
		/// get methods pass their out parameters straight through, so an out value is whatever exec
		/// assigns, even when the result is false.
		/// </summary>
		public ushort[] GetAllModbusArray()
		{
			return(exec.GetAllModbusArray());
		}
		public bool SetModbusregister(int Registernumber, ushort Value)
		{
			return(exec.SetModbusregister(Registernumber, Value));
		}
		public bool SetModbusregisters(int Startregister, ushort[] Values)
		{
			return(exec.SetModbusregisters(Startregister, Values));
		}
		public bool GetModbusregister(int Registernumber, out ushort Value)
		{
			return(exec.GetModbusregister(Registernumber, out Value));
		}
		public bool GetModbusregisters(int Startregister, int Registercount, out ushort[] Values)
		{
			return(exec.GetModbusregisters(Startregister,Registercount, out Values));
		}
		
		/// <summary>
		/// Reads through the main form's LS object rather than through exec.
		/// </summary>
		public string Getprofilename()
		{
			return(exec.mainform.LS.Getprofilename());
		}
		public void RemoveRunfromhere()
		{
			exec.RemoveRunfromhere();
		}
		/// <summary>
		/// Reads exec's rotX, rotY and rotAngle fields directly, without a host method call, one
		/// field after another.
		/// </summary>
		public void GetRotate(out double Rx, out double Ry, out double Angle)
		{
			
			Rx = exec.rotX; Ry = exec.rotY; Angle = exec.rotAngle;
			
		}
        public string Getgcodelinetext(int rownumber)
        {
            return exec.Getgcodelinetext(rownumber);
        }
        public string Getcurrgcodelinetext()
        {
            return exec.Getcurrgcodelinetext();
        }
        public void AddStatusmessage(string message)
        {
            exec.AddStatusmessage(message);
        }
        public int Getcurrentgcodelinenumber()
        {
            return exec.Getcurrentgcodelinenumber();
        }
        public bool Ismacrostopped()
        {
            return exec.Ismacrostopped();
        }
        public int Ismacrorunning(int macronumber)
        {
            return exec.Ismacrorunning(macronumber);
        }
        public double getcurrentfeedrate()
        {
            return exec.getcurrentfeedrate();
        }
        public bool IsGUIdisabled()
        {
            return exec.IsGUIdisabled();
        }
        public void DisableGUI(bool disable)
        {
            exec.DisableGUI(disable);
        }
        public bool Isfillshown()
        {
            return exec.Isfillshown();
        }
        /// <summary>
        /// isAS3 is handed to exec here instead of being resolved to AS3 or AS3jog in this class.
        /// </summary>
        public List<Datatypes.Layerdatastruct> Getlayerslist(bool isAS3)
        {
            return exec.Getlayerslist(isAS3);
        }
        /// <summary>
        /// Both out values are filled by exec.Getmainwindowproperties.
        /// </summary>
        public void Getmainwindowproperties(out Point Windowlocation, out Size Windowsize)
        {
            exec.Getmainwindowproperties(out Windowlocation,out Windowsize);
        }
        public Tooltablestruct[] Gettooltabledata()
        {
            return exec.Gettooltabledata();
        }
        public double Getactualmodalcode(int groupnumber)
        {
           return exec.Getactualmodalcode(groupnumber);
        }
        public bool Isresetactive(bool Showresetmessage)
        {
            return exec.Isresetactive(Showresetmessage);
        }
        public void Disableproberadius(bool Disable)
        {
            exec.Disableproberadius(Disable);
        }
        /// <summary>
        /// Twelve out values: six for X to C and six Cut values for the same axes, all assigned by
        /// exec.
        /// </summary>
        public void Getcutdistancestatistics(out double X, out double Y, out double Z, out double A, out double B, out double C, out double CutX, out double CutY, out double CutZ, out double CutA, out double CutB, out double CutC)
        {
            exec.Getcutdistancestatistics(out X,out Y,out Z,out A,out B,out C,out CutX,out CutY,out CutZ,out CutA,out CutB,out CutC);
        }
        public bool IsValidPortPin(int port,int pin, bool isoutput)
        {
        	return(exec.IsValidPortPin(port,pin,isoutput));
        }
        /// <summary>
        /// Same 0, -1, -2 codes as the other int notifications. The mouse event arguments are
        /// handed over as received, followed by labelnumber and Ismainscreen.
        /// </summary>
        public int Imageviewclick_event(System.Windows.Forms.MouseEventArgs e, int labelnumber, bool Ismainscreen)
        {
        	if(enabled)
			{
				try
				{
					Plugproperties.plugintype.InvokeMember("Imageviewclick_event",System.Reflection.BindingFlags.InvokeMethod, null, Plugproperties.plugininstance, new object[]{e,labelnumber,Ismainscreen});
					return(0);
				}
				catch
				{
					return(-1);
				}
			}
			else return(-2);
        }
        /// <summary>
        /// restart and needtoask go to exec unchanged, and its bool answer is returned.
        /// </summary>
        public bool ShutdownApp(bool restart, bool needtoask)
        {
        	return exec.ShutdownApp(restart,needtoask);
        }
        public int Getcurrenttool()
        {
        	return(exec.Getcurrenttool());
        }
        public int Getnewtool()
        {
        	return(exec.Getnewtool());
        }
        public void Setcurrenttool(int toolnumber)
        {
        	exec.Setcurrenttool(toolnumber);
        }

	    /// <summary>
	    /// Per-add-on record. Get_event sets plugintype and plugininstance and copies pluginname,
	    /// pluginversion and author from the object the add-on returns. The same class is both the
	    /// argument and the expected return type of the add-on's Getproperties_event.
	    /// </summary>
	    [EditorBrowsable(EditorBrowsableState.Never)]
		public class Pluginproperties
		{
			public string pluginname;
			public string pluginversion;
			public string author;
			public string pluginfilename;
			/// <summary>
			/// Used as the type whose methods every InvokeMember call looks up, with plugininstance
			/// as the target object.
			/// </summary>
			public Type plugintype; //runtimetype of plugin object
			public Object plugininstance;
			public Pluginproperties()
			{
			}
		}
    }
}
