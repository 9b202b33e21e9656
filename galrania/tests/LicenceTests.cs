/*
 * Round-trip tests of cls_mainLic. Create makes a serial with createlic, and Check passes a serial
 * back to checklic; the tests assert the return code and the serialCry, options and date it fills
 * in. The tests share only the lic instance, and each builds its own serials.
 */
using galrania;
using Xunit;

public class LicenceTests
{
    private readonly cls_mainLic lic = new cls_mainLic();

    private string Create(string user, int options, string date)
    {
        string prog = "N", serial = "";
        // Program is always "N", and createlic must return 0 before the serial is used.
        Assert.Equal(0, lic.createlic(ref user, ref prog, ref serial, ref options, ref date));
        return serial;
    }

    private int Check(string user, string serial, out string serialCry, out int options, out string date)
    {
        string prog = "N";
        serialCry = "";
        options = 0;
        date = "";
        return lic.checklic(ref user, ref prog, ref serial, ref serialCry, ref options, ref date);
    }

    [Fact]
    public void CreatedLicenceChecksWithItsOptionsAndDate()
    {
        string serial = Create("Alice", 3, "261215");
        // A lower-case user name is expected to check against a serial made for "Alice".
        Assert.Equal(0, Check("alice", serial, out _, out int options, out string date));
        Assert.Equal(3, options);
        Assert.Equal("261215", date);
    }

    [Fact]
    public void ShortSerialGivesOne()
    {
        Assert.Equal(1, Check("Alice", "ABCDEFGHIJ", out _, out _, out _));
    }

    [Fact]
    public void SerialOfAnotherUserIsRefused()
    {
        string serial = Create("Alice", 3, "261215");
        Assert.NotEqual(0, Check("Bob", serial, out _, out _, out _));
    }

    [Fact]
    public void SerialWithChangedOptionsIsRefused()
    {
        string[] parts = Create("Alice", 3, "261215").Split('-');
        // Replaces the last two characters of the second '-' part with "05", so the serial no
        // longer matches what was created.
        parts[1] = parts[1].Substring(0, parts[1].Length - 2) + "05";
        Assert.NotEqual(0, Check("Alice", string.Join("-", parts), out _, out _, out _));
    }

    [Fact]
    public void EncryptedSerialChecksAndDelicGivesThePlainSerial()
    {
        string serial = Create("Alice", 7, "261215");
        Assert.Equal(0, Check("Alice", serial, out string serialCry, out _, out _));
        // Checking a plain serial yields a different encrypted form, and that form also checks and
        // returns the options.
        Assert.NotEqual(serial, serialCry);
        Assert.Equal(0, Check("Alice", serialCry, out _, out int options, out _));
        Assert.Equal(7, options);
        Assert.Equal(serial, lic.Delic(ref serialCry));
    }

    [Fact]
    public void DelicOfShortTextIsAnError()
    {
        string text = "short";
        Assert.Equal("Error in Licence", lic.Delic(ref text));
    }
}
