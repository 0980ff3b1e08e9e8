/*
 * One album record: the photo's name, description, game date and colony. The PNG keeps the name it
 * was taken under, so PathName stays the same when Rename changes the shown name.
 */
using Verse;

namespace Photo;

public class PhotoData : IExposable
{
    public string name;
    public string desc;
    public string time;
    public string location;

    /// <summary>
    /// The file name in the screenshot folder without ".png", as GameComponent_Photo.GetPhotoPath
    /// adds it.
    /// </summary>
    private string pathName;

    public string PathName => pathName;

    /// <summary>
    /// Used when a saved game is loaded; ExposeData fills the fields.
    /// </summary>
    public PhotoData()
    {
    }

    public PhotoData(string name, string desc, string time, string location)
    {
        this.name = name;
        this.desc = desc;
        this.time = time;
        this.location = location;
        pathName = name;
    }

    public void Rename(string newName)
    {
        name = newName;
    }

    public void ExposeData()
    {
        Scribe_Values.Look(ref name, "name");
        Scribe_Values.Look(ref desc, "desc");
        Scribe_Values.Look(ref time, "time");
        Scribe_Values.Look(ref location, "location");
        Scribe_Values.Look(ref pathName, "pathName");
    }
}
