Namespace IPCollector

    ''' <summary>
    ''' NetFlow v9 / IPFIX field type ids. Values of 65000 and above are the collector's own.
    ''' </summary>
    Public Enum TemplateType As Integer
        IN_BYTES = 1
        IN_PKTS = 2
        FLOWS = 3
        PROTOCOL = 4
        IP_TOS = 5
        TCP_FLAGS = 6
        L4_SRC_PORT = 7
        IPV4_SRC_ADDR = 8
        SRC_MASK = 9
        INPUT_SNMP = 10
        L4_DST_PORT = 11
        IPV4_DST_ADDR = 12
        DST_MASK = 13
        OUTPUT_SNMP = 14
        IPV4_NEXT_HOP = 15
        SRC_AS = 16
        DST_AS = 17
        BGP_IPV4_NEXT_HOP = 18
        MUL_DST_PKTS = 19
        MUL_DST_BYTES = 20
        LAST_SWITCHED = 21
        FIRST_SWITCHED = 22
        OUT_BYTES = 23
        OUT_PKTS = 24
        MIN_PKT_LNGTH = 25
        MAX_PKT_LNGTH = 26
        IPV6_SRC_ADDR = 27
        IPV6_DST_ADDR = 28
        IPV6_SRC_MASK = 29
        IPV6_DST_MASK = 30
        IPV6_FLOW_LABEL = 31
        ICMP_TYPE = 32
        MUL_IGMP_TYPE = 33
        SAMPLING_INTERVAL = 34
        SAMPLING_ALGORITHM = 35
        FLOW_ACTIVE_TIMEOUT = 36
        FLOW_INACTIVE_TIMEOUT = 37
        ENGINE_TYPE = 38
        ENGINE_ID = 39
        TOTAL_BYTES_EXP = 40
        TOTAL_PKTS_EXP = 41
        TOTAL_FLOWS_EXP = 42
        IPV4_SRC_PREFIX = 44
        IPV4_DST_PREFIX = 45
        MPLS_TOP_LABEL_TYPE = 46
        MPLS_TOP_LABEL_IP_ADDR = 47
        FLOW_SAMPLER_ID = 48
        FLOW_SAMPLER_MODE = 49
        FLOW_SAMPLER_RANDOM_INTERVAL = 50
        MIN_TTL = 52
        MAX_TTL = 53
        IPV4_IDENT = 54
        DST_TOS = 55
        IN_SRC_MAC = 56
        OUT_DST_MAC = 57
        SRC_VLAN = 58
        DST_VLAN = 59
        IP_PROTOCOL_VERSION = 60
        DIRECTION = 61
        IPV6_NEXT_HOP = 62
        EXPORTER_IPV4_ADDRESS = 130
        EXPORTER_IPV6_ADDRESS = 131
        FLOW_START_SECONDS = 150
        FLOW_END_SECONDS = 151
        FLOW_START_MILLISECONDS = 152
        FLOW_END_MILLISECONDS = 153
        ' Set by the collector: the record date, UNIX seconds (4 bytes, network order).
        RECORD_DATE = 65000
        WebBasic = 65001
        WebExtended = 65002
        MailBasic = 65003
        MailExtended = 65004
    End Enum

    ''' <summary>
    ''' The fields of a NetFlow v5 record, by their TemplateType ids.
    ''' </summary>
    Public Enum TemplateV5Fields As Integer
        IN_BYTES = 1
        IN_PKTS = 2
        PROTOCOL = 4
        IP_TOS = 5
        TCP_FLAGS = 6
        L4_SRC_PORT = 7
        IPV4_SRC_ADDR = 8
        SRC_MASK = 9
        INPUT_SNMP = 10
        L4_DST_PORT = 11
        IPV4_DST_ADDR = 12
        DST_MASK = 13
        OUTPUT_SNMP = 14
        IPV4_NEXT_HOP = 15
        SRC_AS = 16
        DST_AS = 17
        LAST_SWITCHED = 21
        FIRST_SWITCHED = 22
    End Enum

End Namespace
