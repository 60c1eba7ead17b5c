/*
 * Thirteen string fields, each behind a Get/Set pair, with no other logic. No setter checks its
 * value, so a null or untrimmed string handed in comes back unchanged from the matching getter.
 * ItemPickerForm reads the four Kanji getters and GetShinjikicho to build one list line per
 * record.
 */
using System;

/// <summary>
/// Holds one result row. Every field starts empty, so a record that was never filled returns empty
/// strings. Setters store values as given; ItemLookup.ToRecords does the trimming and the insert
/// into the number.
/// </summary>
public sealed class AddressRecord
{
	private string shubetsu = String.Empty;
	private string renban = String.Empty;
	/// <summary>
	/// Kept as text, not as a number, so any characters the caller places in it survive unchanged.
	/// </summary>
	private string number = String.Empty;
	private string todofuKanji = String.Empty;
	private string shikuchosonKanji = String.Empty;
	private string tyoikikaKanji = String.Empty;
	private string biruKanji = String.Empty;
	private string todofuKana = String.Empty;
	private string shikuchosonKana = String.Empty;
	private string tyoikikaKana = String.Empty;
	private string biruKana = String.Empty;
	/// <summary>
	/// ItemPickerForm adds a suffix built around this value only when it differs from String.Empty,
	/// so a record left at its starting value shows no suffix.
	/// </summary>
	private string shinjikicho = String.Empty;
	private string shinjikichoKana = String.Empty;

	/// <summary>
	/// Nothing to set here: the field initializers above give every field its starting value before
	/// this body runs.
	/// </summary>
	public AddressRecord()
	{
	}

	public string GetShubetsu()
	{
		return shubetsu;
	}

	public void SetShubetsu(string value)
	{
		shubetsu = value;
	}

	public string GetRenban()
	{
		return renban;
	}

	public void SetRenban(string value)
	{
		renban = value;
	}

	public string GetNumber()
	{
		return number;
	}

	public void SetNumber(string value)
	{
		number = value;
	}

	public string GetTodofuKanji()
	{
		return todofuKanji;
	}

	public void SetTodofuKanji(string value)
	{
		todofuKanji = value;
	}

	public string GetShikuchosonKanji()
	{
		return shikuchosonKanji;
	}

	public void SetShikuchosonKanji(string value)
	{
		shikuchosonKanji = value;
	}

	public string GetTyoikikaKanji()
	{
		return tyoikikaKanji;
	}

	public void SetTyoikikaKanji(string value)
	{
		tyoikikaKanji = value;
	}

	public string GetBiruKanji()
	{
		return biruKanji;
	}

	public void SetBiruKanji(string value)
	{
		biruKanji = value;
	}

	public string GetTodofuKana()
	{
		return todofuKana;
	}

	public void SetTodofuKana(string value)
	{
		todofuKana = value;
	}

	public string GetShikuchosonKana()
	{
		return shikuchosonKana;
	}

	public void SetShikuchosonKana(string value)
	{
		shikuchosonKana = value;
	}

	public string GetTyoikikaKana()
	{
		return tyoikikaKana;
	}

	public void SetTyoikikaKana(string value)
	{
		tyoikikaKana = value;
	}

	public string GetBiruKana()
	{
		return biruKana;
	}

	public void SetBiruKana(string value)
	{
		biruKana = value;
	}

	public string GetShinjikicho()
	{
		return shinjikicho;
	}

	public void SetShinjikicho(string value)
	{
		shinjikicho = value;
	}

	public string GetShinjikichoKana()
	{
		return shinjikichoKana;
	}

	public void SetShinjikichoKana(string value)
	{
		shinjikichoKana = value;
	}
}
