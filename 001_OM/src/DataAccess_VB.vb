''' <summary>
''' Holds records as plain mutable classes, one class per kind of record: client settings, groups,
''' group restrictions, users, user status entries, cluster link servers and cluster share users.
''' Every property reads and writes its own private backing field with no validation, conversion or
''' change notification, so whatever a caller assigns, including Nothing, comes back unchanged. The
''' classes share no state and call no other code. They relate only through matching property names
''' such as group_id and cluster_linkserver_id, whose nullability differs from class to class.
''' Declared without an access modifier, each class is Friend and visible only inside its assembly.
''' </summary>
Class om_client_settings
    ''' <summary>
    ''' Non-nullable, so a new instance reads 0 until it is assigned, and that 0 cannot be told
    ''' apart from a stored 0.
    ''' </summary>
    Public Property client_setting_id() As Integer
        Get
            Return m_client_setting_id
        End Get
        Set(value As Integer)
            m_client_setting_id = Value
        End Set
    End Property

    Private m_client_setting_id As Integer

    ''' <summary>
    ''' Kept as a plain String that nothing here parses or checks, and an unassigned value is
    ''' Nothing rather than an empty string.
    ''' </summary>
    Public Property voice_server_ip() As String
        Get
            Return m_voice_server_ip
        End Get
        Set(value As String)
            m_voice_server_ip = value
        End Set
    End Property

    Private m_voice_server_ip As String

    ''' <summary>
    ''' Nullable(Of Boolean) has three states: True, False and Nothing. A VB If on Nothing takes the
    ''' False branch, while reading .Value on Nothing throws InvalidOperationException, so check
    ''' HasValue when unset must differ from False.
    ''' </summary>
    Public Property idle() As Nullable(Of Boolean)
        Get
            Return m_idle
        End Get
        Set(value As Nullable(Of Boolean))
            m_idle = value
        End Set
    End Property

    Private m_idle As Nullable(Of Boolean)

    ''' <summary>
    ''' Independent of idle, so setting either one leaves the other unchanged and a record can carry
    ''' minutes while idle is False or Nothing; no range is enforced, so zero or negative values
    ''' pass through.
    ''' </summary>
    Public Property idle_minutes() As Nullable(Of Integer)
        Get
            Return m_idle_minutes
        End Get
        Set(value As Nullable(Of Integer))
            m_idle_minutes = value
        End Set
    End Property

    Private m_idle_minutes As Nullable(Of Integer)

    Public Property change_password() As Nullable(Of Boolean)
        Get
            Return m_change_password
        End Get
        Set(value As Nullable(Of Boolean))
            m_change_password = Value
        End Set
    End Property

    Private m_change_password As Nullable(Of Boolean)
End Class

''' <summary>
''' group_id here is a plain Integer, but om_user_master and om_group_restriction hold group_id as
''' Nullable(Of Integer). Comparing the two with = yields Nothing when the nullable side is Nothing,
''' and If treats that as False.
''' </summary>
Class om_group_master
    Public Property group_id() As Integer
        Get
            Return m_group_id
        End Get
        Set(value As Integer)
            m_group_id = Value
        End Set
    End Property

    Private m_group_id As Integer

    Public Property name() As String
        Get
            Return m_name
        End Get
        Set(value As String)
            m_name = value
        End Set
    End Property

    Private m_name As String

    ''' <summary>
    ''' Free-form String, and no allowed set of values is defined or checked in this class.
    ''' </summary>
    Public Property filter_type() As String
        Get
            Return m_filter_type
        End Get
        Set(value As String)
            m_filter_type = value
        End Set
    End Property

    Private m_filter_type As String

    ''' <summary>
    ''' om_user_master declares a property with the same name and type, but the two are separate
    ''' fields and nothing here copies one into the other.
    ''' </summary>
    Public Property hideoffline() As Nullable(Of Boolean)
        Get
            Return m_hideoffline
        End Get
        Set(value As Nullable(Of Boolean))
            m_hideoffline = Value
        End Set
    End Property

    Private m_hideoffline As Nullable(Of Boolean)
End Class

''' <summary>
''' Either of the two nullable group ids may be Nothing, and neither is checked against the other,
''' so a record may even name the same id in both.
''' </summary>
Class om_group_restriction
    Public Property restriction_id() As Integer
        Get
            Return m_restriction_id
        End Get
        Set(value As Integer)
            m_restriction_id = Value
        End Set
    End Property

    Private m_restriction_id As Integer

    Public Property group_id() As Nullable(Of Integer)
        Get
            Return m_group_id
        End Get
        Set(value As Nullable(Of Integer))
            m_group_id = Value
        End Set
    End Property

    Private m_group_id As Nullable(Of Integer)

    Public Property restriction_group_id() As Nullable(Of Integer)
        Get
            Return m_restriction_group_id
        End Get
        Set(value As Nullable(Of Integer))
            m_restriction_group_id = Value
        End Set
    End Property

    Private m_restriction_group_id As Nullable(Of Integer)

    ''' <summary>
    ''' Unlike the other ids this is a String, so it can hold any text, including Nothing or an
    ''' empty string.
    ''' </summary>
    Public Property temp_id() As String
        Get
            Return m_temp_id
        End Get
        Set(value As String)
            m_temp_id = Value
        End Set
    End Property

    Private m_temp_id As String
End Class

''' <summary>
''' Puts identity, login, contact, time-zone, presence and cluster values on one object. Among its
''' Boolean, Date, Integer and Decimal properties only user_id is non-nullable, so every other one
''' reads Nothing until it is set.
''' </summary>
Class om_user_master
    Public Property user_id() As Integer
        Get
            Return m_user_id
        End Get
        Set(value As Integer)
            m_user_id = Value
        End Set
    End Property

    Private m_user_id As Integer

    ''' <summary>
    ''' Nullable(Of Date) is the same type as the Nullable(Of DateTime) used in om_user_status,
    ''' because Date is the VB keyword for System.DateTime.
    ''' </summary>
    Public Property created_date() As Nullable(Of Date)
        Get
            Return m_created_date
        End Get
        Set(value As Nullable(Of Date))
            m_created_date = Value
        End Set
    End Property

    Private m_created_date As Nullable(Of Date)

    Public Property display_name() As String
        Get
            Return m_display_name
        End Get
        Set(value As String)
            m_display_name = Value
        End Set
    End Property

    Private m_display_name As String

    Public Property login_name() As String
        Get
            Return m_login_name
        End Get
        Set(value As String)
            m_login_name = Value
        End Set
    End Property

    Private m_login_name As String

    ''' <summary>
    ''' Stored and returned exactly as assigned, and this class applies no hashing, encryption or
    ''' trimming to it.
    ''' </summary>
    Public Property password() As String
        Get
            Return m_password
        End Get
        Set(value As String)
            m_password = Value
        End Set
    End Property

    Private m_password As String

    Public Property role() As String
        Get
            Return m_role
        End Get
        Set(value As String)
            m_role = Value
        End Set
    End Property

    Private m_role As String

    ''' <summary>
    ''' local_time_zone and time_zone_value are set separately, and changing one does not recompute
    ''' the other, so callers must keep the pair consistent themselves.
    ''' </summary>
    Public Property local_time_zone() As String
        Get
            Return m_local_time_zone
        End Get
        Set(value As String)
            m_local_time_zone = Value
        End Set
    End Property

    Private m_local_time_zone As String

    Public Property time_zone_value() As Nullable(Of Decimal)
        Get
            Return m_time_zone_value
        End Get
        Set(value As Nullable(Of Decimal))
            m_time_zone_value = Value
        End Set
    End Property

    Private m_time_zone_value As Nullable(Of Decimal)

    Public Property business_phone() As String
        Get
            Return m_business_phone
        End Get
        Set(value As String)
            m_business_phone = Value
        End Set
    End Property

    Private m_business_phone As String

    Public Property mobile_phone() As String
        Get
            Return m_mobile_phone
        End Get
        Set(value As String)
            m_mobile_phone = Value
        End Set
    End Property

    Private m_mobile_phone As String

    Public Property fax() As String
        Get
            Return m_fax
        End Get
        Set(value As String)
            m_fax = Value
        End Set
    End Property

    Private m_fax As String

    Public Property gender() As String
        Get
            Return m_gender
        End Get
        Set(value As String)
            m_gender = Value
        End Set
    End Property

    Private m_gender As String

    Public Property notes() As String
        Get
            Return m_notes
        End Get
        Set(value As String)
            m_notes = Value
        End Set
    End Property

    Private m_notes As String

    ''' <summary>
    ''' Three-state like the other flags, so a user whose value is Nothing here goes down the False
    ''' branch of a plain If.
    ''' </summary>
    Public Property active() As Nullable(Of Boolean)
        Get
            Return m_active
        End Get
        Set(value As Nullable(Of Boolean))
            m_active = Value
        End Set
    End Property

    Private m_active As Nullable(Of Boolean)

    Public Property last_logged_in() As Nullable(Of Date)
        Get
            Return m_last_logged_in
        End Get
        Set(value As Nullable(Of Date))
            m_last_logged_in = Value
        End Set
    End Property

    Private m_last_logged_in As Nullable(Of Date)

    Public Property ml() As String
        Get
            Return m_ml
        End Get
        Set(value As String)
            m_ml = Value
        End Set
    End Property

    Private m_ml As String

    ''' <summary>
    ''' Nullable, unlike om_group_master.group_id, so a user may carry no group at all.
    ''' </summary>
    Public Property group_id() As Nullable(Of Integer)
        Get
            Return m_group_id
        End Get
        Set(value As Nullable(Of Integer))
            m_group_id = Value
        End Set
    End Property

    Private m_group_id As Nullable(Of Integer)

    Public Property email() As String
        Get
            Return m_email
        End Get
        Set(value As String)
            m_email = Value
        End Set
    End Property

    Private m_email As String

    Public Property photo() As String
        Get
            Return m_photo
        End Get
        Set(value As String)
            m_photo = Value
        End Set
    End Property

    Private m_photo As String

    ''' <summary>
    ''' Set and read on its own, and it is not derived from any om_user_status record.
    ''' </summary>
    Public Property is_online() As Nullable(Of Boolean)
        Get
            Return m_is_online
        End Get
        Set(value As Nullable(Of Boolean))
            m_is_online = Value
        End Set
    End Property

    Private m_is_online As Nullable(Of Boolean)

    Public Property is_activedirectoryuser() As Nullable(Of Boolean)
        Get
            Return m_is_activedirectoryuser
        End Get
        Set(value As Nullable(Of Boolean))
            m_is_activedirectoryuser = Value
        End Set
    End Property

    Private m_is_activedirectoryuser As Nullable(Of Boolean)

    Public Property hideoffline() As Nullable(Of Boolean)
        Get
            Return m_hideoffline
        End Get
        Set(value As Nullable(Of Boolean))
            m_hideoffline = Value
        End Set
    End Property

    Private m_hideoffline As Nullable(Of Boolean)

    ''' <summary>
    ''' Nullable here but a plain Integer in om_cluster_linkserver and om_cluster_share_user. No
    ''' rule ties it to cluster_user_id, cluster_display_name, cluster_group_name or cluster_user,
    ''' so any mix of set and unset values among them is possible.
    ''' </summary>
    Public Property cluster_linkserver_id() As Nullable(Of Integer)
        Get
            Return m_cluster_linkserver_id
        End Get
        Set(value As Nullable(Of Integer))
            m_cluster_linkserver_id = Value
        End Set
    End Property

    Private m_cluster_linkserver_id As Nullable(Of Integer)

    Public Property cluster_user_id() As Nullable(Of Integer)
        Get
            Return m_cluster_user_id
        End Get
        Set(value As Nullable(Of Integer))
            m_cluster_user_id = Value
        End Set
    End Property

    Private m_cluster_user_id As Nullable(Of Integer)

    Public Property cluster_display_name() As String
        Get
            Return m_cluster_display_name
        End Get
        Set(value As String)
            m_cluster_display_name = Value
        End Set
    End Property

    Private m_cluster_display_name As String

    Public Property cluster_group_name() As String
        Get
            Return m_cluster_group_name
        End Get
        Set(value As String)
            m_cluster_group_name = Value
        End Set
    End Property

    Private m_cluster_group_name As String

    Public Property cluster_user() As Nullable(Of Boolean)
        Get
            Return m_cluster_user
        End Get
        Set(value As Nullable(Of Boolean))
            m_cluster_user = Value
        End Set
    End Property

    Private m_cluster_user As Nullable(Of Boolean)
End Class

''' <summary>
''' status_id and user_id are plain Integers that read 0 until assigned, while status_date may stay
''' Nothing.
''' </summary>
Class om_user_status
    Public Property user_status_id() As Integer
        Get
            Return m_user_status_id
        End Get
        Set(value As Integer)
            m_user_status_id = Value
        End Set
    End Property

    Private m_user_status_id As Integer
    Public Property user_id() As Integer
        Get
            Return m_user_id
        End Get
        Set(value As Integer)
            m_user_id = Value
        End Set
    End Property

    Private m_user_id As Integer
    Public Property status() As String
        Get
            Return m_status
        End Get
        Set(value As String)
            m_status = Value
        End Set
    End Property

    Private m_status As String
    Public Property status_date() As Nullable(Of DateTime)
        Get
            Return m_status_date
        End Get
        Set(value As Nullable(Of DateTime))
            m_status_date = Value
        End Set
    End Property

    Private m_status_date As Nullable(Of DateTime)
End Class

''' <summary>
''' Apart from the Integer id, its properties are Strings or nullable Booleans, so a new object
''' reads Nothing everywhere except cluster_linkserver_id, which reads 0.
''' </summary>
Class om_cluster_linkserver
    Public Property cluster_linkserver_id() As Integer
        Get
            Return m_cluster_linkserver_id
        End Get
        Set(value As Integer)
            m_cluster_linkserver_id = value
        End Set
    End Property

    Private m_cluster_linkserver_id As Integer

    Public Property linkserver_ip() As String
        Get
            Return m_linkserver_ip
        End Get
        Set(value As String)
            m_linkserver_ip = value
        End Set
    End Property

    Private m_linkserver_ip As String

    Public Property unique_identification_name() As String
        Get
            Return m_unique_identification_name
        End Get
        Set(value As String)
            m_unique_identification_name = value
        End Set
    End Property

    Private m_unique_identification_name As String

    Public Property user_type() As String
        Get
            Return m_user_type
        End Get
        Set(value As String)
            m_user_type = value
        End Set
    End Property

    Private m_user_type As String

    Public Property accept_all_users() As Nullable(Of Boolean)
        Get
            Return m_accept_all_users
        End Get
        Set(value As Nullable(Of Boolean))
            m_accept_all_users = value
        End Set
    End Property

    Private m_accept_all_users As Nullable(Of Boolean)

    Public Property login_success() As Nullable(Of Boolean)
        Get
            Return m_login_success
        End Get
        Set(value As Nullable(Of Boolean))
            m_login_success = value
        End Set
    End Property

    Private m_login_success As Nullable(Of Boolean)

    Public Property status_message() As String
        Get
            Return m_status_message
        End Get
        Set(value As String)
            m_status_message = value
        End Set
    End Property

    Private m_status_message As String

    Public Property available_new_user() As Nullable(Of Boolean)
        Get
            Return m_available_new_user
        End Get
        Set(value As Nullable(Of Boolean))
            m_available_new_user = value
        End Set
    End Property

    Private m_available_new_user As Nullable(Of Boolean)
End Class

''' <summary>
''' Three of its four values are non-nullable Integers defaulting to 0, and only is_accepted is
''' nullable, which gives True, False and Nothing as distinct states.
''' </summary>
Class om_cluster_share_user
    Public Property share_user_id() As Integer
        Get
            Return m_share_user_id
        End Get
        Set(value As Integer)
            m_share_user_id = value
        End Set
    End Property

    Private m_share_user_id As Integer

    Public Property cluster_linkserver_id() As Integer
        Get
            Return m_cluster_linkserver_id
        End Get
        Set(value As Integer)
            m_cluster_linkserver_id = value
        End Set
    End Property

    Private m_cluster_linkserver_id As Integer

    Public Property user_id() As Integer
        Get
            Return m_user_id
        End Get
        Set(value As Integer)
            m_user_id = value
        End Set
    End Property

    Private m_user_id As Integer

    Public Property is_accepted() As Nullable(Of Boolean)
        Get
            Return m_is_accepted
        End Get
        Set(value As Nullable(Of Boolean))
            m_is_accepted = value
        End Set
    End Property

    Private m_is_accepted As Nullable(Of Boolean)
End Class
